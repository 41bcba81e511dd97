using System;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
   /// <summary>
   /// Names only the item by type and key; the new name itself is not carried and has to be read
   /// from the item.
   /// </summary>
   public class OffSheetItemNameChange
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
		/// Create a new OffSheetItemNameChange
		/// </summary>
		/// <param name="type"></param>
		/// <param name="ItemKey"></param>
		public OffSheetItemNameChange(ItemReference.ReferenceTypeEnum type, string ItemKey)
		{
			// The key is stored as given and is not checked for null or empty.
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
