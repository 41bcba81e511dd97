using System;
using System.Collections.Generic;
using System.Linq;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
	/// <summary>
	/// Parameters for deleting items and tags
	/// </summary>
	public class DeleteItemTags
	{
		/// <summary>
		/// The key for the item being deleted
		/// </summary>
		private string m_ItemKey;

		/// <summary>
		/// The tags that were removed along with the row that they were removed from
		/// </summary>
		private List<Tuple<int, ItemReference>> m_RemovedItems;

		/// <summary>
		/// The key for the item being deleted
		/// </summary>
		public string ItemKey
		{ get { return m_ItemKey; } }

		/// <summary>
		/// The tags that were removed along with the row that they were removed from
		/// </summary>
		public List<Tuple<int, ItemReference>> RemovedReferences
		{ get { return m_RemovedItems; } }
	}
}
