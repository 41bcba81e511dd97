/*
 * Pairs a native manager pointer with a managed list of Tag wrappers, offering lookup by ID.
 */
using System;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine;
public partial class TagManager : ChangeNotifyingHandle, IDisposable {
	private bool m_IsPersonal;
	private unsafe TTagManager* m_Manager;
	private List<Tag> m_Tags;

	/// <summary>
	/// Linear scan: returns the first matching tag, or null when none matches or the list is empty.
	/// </summary>
	public Tag FindTag(int TagId) {
		foreach (Tag tag in m_Tags) {
			if (tag.ID == TagId) {
				return tag;
			}
		}
		return null;
	}

	public bool IsLinked =>
  !m_IsPersonal;

	/// <summary>
	/// Returns the internal list itself, so callers' edits change this manager's tags.
	/// </summary>
	public List<Tag> Tags =>
  m_Tags;

	protected virtual void Dispose(bool disposing) {
		if (disposing) {
			olh();
		} else {
			// base.Finalize() runs after this destructor by itself.
		}
	}

	public void Dispose() {
		Dispose(true);
		GC.SuppressFinalize(this);
	}
}
