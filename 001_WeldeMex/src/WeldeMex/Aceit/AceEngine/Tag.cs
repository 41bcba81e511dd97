/*
 * Wraps a native tag pointer: font changes go straight to a native setter, and disposal calls a
 * helper only on explicit disposal.
 */
using System;

namespace WeldeMex.Aceit.AceEngine;
public partial class Tag : ChangeNotifyingBase, IDisposable {
	private bool m_IsPersonal;
	private unsafe TTag* m_Tag;

	public unsafe int FontID {
		set {
			Module1.SetTagFontID(m_Tag, value);
			// Keeps this wrapper alive until the native call returns, so finalization cannot
			// happen mid-call.
			GC.KeepAlive(this);
		}
	}

	public bool IsLinked =>
  !m_IsPersonal;

	protected virtual void Dispose(bool disposing) {
		if (disposing) {
			olf();
		} else {
			// base.Finalize() runs after this destructor by itself.
		}
	}

	public void Dispose() {
		Dispose(true);
		GC.SuppressFinalize(this);
	}
}
