using System;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
	/// <summary>
	/// Action parameter object for changing the name of an off-sheet item document.
	/// </summary>
	public class OffSheetItemDocumentNameChange
	{
		/// <summary>
		/// Type of off-sheet item
		/// </summary>
		private ItemReference.ReferenceTypeEnum m_ReferenceType;

		/// <summary>
		/// The off-sheet item key
		/// </summary>
		private string m_ItemKey;

		/// <summary>
		/// Create a new OffSheetItemDocumentNameChange
		/// </summary>
		/// <param name="type"></param>
		/// <param name="ItemKey"></param>
		public OffSheetItemDocumentNameChange(ItemReference.ReferenceTypeEnum type, string ItemKey)
		{
			// Only the type and key are kept, so the new document name must be read from the item
			// when the action is applied.
			m_ReferenceType = type;
			m_ItemKey = ItemKey;
		}

		/// <summary>
		/// Type of off-sheet item
		/// </summary>
		public ItemReference.ReferenceTypeEnum ReferenceType
		{
			get { return m_ReferenceType; }
		}

		/// <summary>
		/// The key of the off-sheet item
		/// </summary>
		public string ItemKey
		{
			get { return m_ItemKey; }
		}
	}
}
