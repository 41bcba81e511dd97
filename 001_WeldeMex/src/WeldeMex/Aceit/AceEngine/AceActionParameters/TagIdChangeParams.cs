namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
	/// <summary>
	/// Change Tag Id Parameters
	/// </summary>
	public class TagIdChangeParams
	{
		/// <summary>
		/// Reference that contains the tag
		/// </summary>
		private ItemReference m_Reference;

		/// <summary>
		/// Old Tag Id
		/// </summary>
		private int m_OldTagId;

		/// <summary>
		/// New Tag Id
		/// </summary>
		private int m_NewTagId;

		/// <summary>
		/// Reference that contains the tag to be changed
		/// </summary>
		public ItemReference Reference
		{
			// The tag id is changed inside this reference, so the old and new ids are only
			// meaningful together with it.
			get { return m_Reference; }
		}

		/// <summary>
		/// Old Tag Id
		/// </summary>
		public int OldTagId
		{
			get { return m_OldTagId; }
		}

		/// <summary>
		/// New Tag Id
		/// </summary>
		public int NewTagId
		{
			get { return m_NewTagId; }
		}
	}
}
