/*
 * Wraps native learning-curve info, with both enums numbered from 1 (UnitReference 1 through
 * LotReference 3; UnitTheory 1, CumulativeAverageTheory 2), so 0 is no named member. Setting
 * IsLinked to false once copy-constructs the shared info into a new 504-byte block, freeing the
 * block if the copy throws, and then uses the copy; setting true changes nothing.
 */
#region Using Directives

using System;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class LearningProperties : LearningNotifier, IDisposable
{
	public enum LearningReference
	{
		UnitReference = 1,
		CumulativeAverageReference,
		LotReference,
	}

	public enum LearningTheory
	{
		UnitTheory = 1,
		CumulativeAverageTheory,
	}

	private unsafe LC_INFO* m_Info;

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
			if (!m_IsPersonal && !value)
			{
				LC_INFO* memory = (LC_INFO*)Module1.@new(504ul);
				bool constructed = false;
				LC_INFO* ptr;
				try
				{
					ptr = memory != null ? Module1.CopyConstructLearningInfo(memory, m_Info) : null;
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						Module1.delete(memory, 504ul);
					}
				}
				m_Info = ptr;
				m_IsPersonal = true;
			}
			GC.KeepAlive(this);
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
