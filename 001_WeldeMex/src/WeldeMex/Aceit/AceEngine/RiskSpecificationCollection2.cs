/*
 * Wraps a native risk specification list as an off-sheet item collection. Clear empties the native
 * list directly, while RemoveItem and FindItem satisfy the interface by forwarding keys to Remove
 * and Find. IsLinked reports whether the list is shared, and explicit disposal calls
 * DeleteManaged.
 */
#region Using Directives

using System;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class RiskSpecificationCollection2 : OffSheetItemCollection, IOffSheetItemCollection, IDisposable
{
	private bool m_IsPersonal;

	private unsafe TRiskSpecList* m_Specs;

	public bool IsLinked
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			return !m_IsPersonal;
		}
	}

	public unsafe void Clear()
	{
		Module1.LocalRiskClampClear(m_Specs);
		GC.KeepAlive(this);
	}

	public virtual void RemoveItem(string ItemKey)
	{
		Remove(ItemKey);
	}

	public virtual IOffSheetItem FindItem(string ItemKey)
	{
		return Find(ItemKey);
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
