/*
 * Holds native iteration state over a case: the case record, the current entry position and a
 * first-step flag. The Current setter discards its value, and Dispose(true) releases the native
 * state.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseInputs
	{
		public partial class Iterator : IEnumerator, IDisposable
		{
			private long m_CreateTime;

			private unsafe RawRecordAe* m_Case;

			private unsafe TCase.iterator* m_CurEntry;

			private bool IsFirstTime;

			public virtual object Current
			{
				set
				{
				}
			}

			protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
			{
				if (disposing)
				{
					ReleaseNative();
				}
			}

			public void Dispose()
			{
				Dispose(true);
				GC.SuppressFinalize(this);
			}
		}
	}
}
