/*
 * Holds a native document manager pointer and exposes only whether it is shared, plus explicit
 * disposal through DeleteManaged; unlike the other wrappers' IsLinked, this one has no setter.
 */
#region Using Directives

using System;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class DocumentManager : NativeValueNotifier, IDisposable
{
	private bool m_IsPersonal;

	private unsafe TDocumentManager* m_Manager;

	public bool IsLinked
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			return !m_IsPersonal;
		}
	}

	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool ExplicitDispose)
	{
		if (ExplicitDispose)
		{
			DeleteManaged();
		}
	}

	public void Dispose()
	{
		Dispose(ExplicitDispose: true);
		GC.SuppressFinalize(this);
	}
}
