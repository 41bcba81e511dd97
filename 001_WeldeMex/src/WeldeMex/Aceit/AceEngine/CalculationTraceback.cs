/*
 * Wraps a native variable web and answers dependency queries about it by row: successors,
 * predecessors, learning rows and shared items. Each query passes m_Variables to a Module1
 * function. A non-null native result is wrapped in a managed collection or LearningProperties;
 * otherwise the query returns null. GC.KeepAlive then keeps the wrapper reachable until the native
 * call using its pointer has returned. The pointer is shared with its source until IsLinked is set
 * to false, which switches this object to its own copy. Explicit disposal calls DeleteManaged; the
 * finalizer path does nothing here.
 */
#region Using Directives

using System;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class CalculationTraceback : NativeNotifierBase, IDisposable
{
	/// <summary>
	/// Native web that every query reads: shared while m_IsPersonal is false, a private copy once
	/// it is true.
	/// </summary>
	private unsafe TVariableWeb* m_Variables;

	private bool m_IsPersonal;

	public unsafe bool IsLinked
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			return !m_IsPersonal;
		}
		[param: MarshalAs(UnmanagedType.U1)]
		set
		{
			// Unlinking happens at most once: setting true, or setting false when already
			// personal, leaves the pointer as it is, so a copy is never relinked.
			if (!m_IsPersonal && !value)
			{
				// Allocate a 208-byte block and copy-construct the current web into it; the
				// finally frees the block if construction throws, leaving m_Variables on the
				// shared web.
				TVariableWeb* memory = (TVariableWeb*)Module1.@new(208ul);
				bool constructed = false;
				TVariableWeb* ptr;
				try
				{
					ptr = memory != null ? Module1.CopyConstructVariableWeb(memory, m_Variables) : null;
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						Module1.delete(memory, 208ul);
					}
				}
				// Switch to the copy only after it is fully built, then mark it personal so
				// IsLinked reads false from now on.
				m_Variables = ptr;
				m_IsPersonal = true;
			}
			GC.KeepAlive(this);
		}
	}

	public ReferenceCollection GetDirectSuccessors(string VariableName)
	{
		// Looks up by name rather than by row; an unknown name gives null, not an empty
		// collection.
		Variable variable = FindVariable(VariableName);
		if (variable != null)
		{
			return new ReferenceCollection(variable.References);
		}
		return null;
	}

	public unsafe ReferenceCollection GetAddressedSuccessors(int Row)
	{
		EQ_TOKEN.TTokenRefList* properAddressedSuccessors = Module1.GetProperAddressedSuccessors(m_Variables, Row);
		if (properAddressedSuccessors != null)
		{
			GC.KeepAlive(this);
			return new ReferenceCollection(properAddressedSuccessors);
		}
		GC.KeepAlive(this);
		return null;
	}

	public unsafe VariableCollection2 GetDirectPredecessors(int Row)
	{
		TTokenList* properDirectPredecessors = Module1.GetProperDirectPredecessors(m_Variables, Row);
		if (properDirectPredecessors != null)
		{
			GC.KeepAlive(this);
			return new VariableCollection2(properDirectPredecessors);
		}
		GC.KeepAlive(this);
		return null;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IsLearningRow(int Row)
	{
		bool result = Module1.IsProperLearningRow(m_Variables, Row);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IsSharedLearningRow(int Row)
	{
		bool result = Module1.IsProperSharedLearningRow(m_Variables, Row);
		GC.KeepAlive(this);
		return result;
	}

	public unsafe int FindMainSharedItem(int Row)
	{
		int result = Module1.FindProperMainSharedItem(m_Variables, Row);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IsMainSharedItem(int Row)
	{
		bool result = Module1.IsProperMainSharedItem(m_Variables, Row);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IsDepSharedItem(int Row)
	{
		bool result = Module1.IsProperDepSharedItem(m_Variables, Row);
		GC.KeepAlive(this);
		return result;
	}

	public unsafe LearningProperties GetLearningProperties(int Row)
	{
		LC_INFO* properLearningProperties = Module1.GetProperLearningProperties(m_Variables, Row);
		if (properLearningProperties == null)
		{
			GC.KeepAlive(this);
			return null;
		}
		GC.KeepAlive(this);
		return new LearningProperties(properLearningProperties);
	}

	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool ExplicitDispose)
	{
		// Only explicit disposal releases through DeleteManaged; the false case does nothing here.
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
