using System;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
	/// <summary>
	/// Action for changing the key of an off-sheet item
	/// </summary>
	public class OffSheetItemKeyChange
	{

		/// <summary>
		/// Type of off-sheet item
		/// </summary>
		private ItemReference.ReferenceTypeEnum m_ReferenceType;

		/// <summary>
		/// The original ID of the off-sheet item prior to change
		/// </summary>
		private string m_OldKey;

		/// <summary>
		/// The key of the off-sheet item after the change
		/// </summary>
		private string m_NewKey;

		/// <summary>
		/// Creates a new OffSheetItemKeyChange
		/// </summary>
		/// <param name="type"></param>
		/// <param name="OldKey"></param>
		/// <param name="NewKey"></param>
		public OffSheetItemKeyChange(ItemReference.ReferenceTypeEnum type, string OldKey, string NewKey)
		{
			// Stores both keys so the change can be applied or reversed by looking up either one.
			m_ReferenceType = type;
			m_OldKey = OldKey;
			m_NewKey = NewKey;
		}

		/// <summary>
		/// Type of off-sheet item
		/// </summary>
		public ItemReference.ReferenceTypeEnum ReferenceType
		{
			// Tells which kind of off-sheet item the keys belong to, since keys are only looked up
			// within one type.
			get { return m_ReferenceType; }
		}

		/// <summary>
		/// The original ID of the off-sheet item prior to change
		/// </summary>
		public string OldKey
		{
			get { return m_OldKey; }
		}

		/// <summary>
		/// The key of the off-sheet item after the change
		/// </summary>
		public string NewKey
		{
			get { return m_NewKey; }
		}
	}
}
