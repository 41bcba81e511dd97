/*
 * Wraps a native token reference list and supplies an Iterator over it. The Iterator builds its
 * own 16-byte list from Source and starts with a null cursor, meaning enumeration has not begun.
 * Reset checks that the list is still current, then frees the cursor and nulls it.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class ReferenceCollection : CostModelNotifier, IDisposable
	{
		public partial class Iterator : IEnumerator, IDisposable
		{
			private unsafe RawRecordAa* m_Refs;

			private unsafe std.ColumnRef* m_CurRef;

			public unsafe Iterator(RawRecordAa* Source)
			{
				RawRecordAa* ptr = (RawRecordAa*)Module1.@new(16ul);
				bool constructed = false;
				RawRecordAa* refs;
				try
				{
					if (ptr != null)
					{
						refs = Module1.ConstructRefList(ptr, Source);
					}
					else
					{
						refs = null;
					}
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						Module1.delete(ptr, 16ul);
					}
				}
				m_Refs = refs;
				// A null cursor marks the position before the first reference.
				m_CurRef = null;
				GC.KeepAlive(this);
			}

			public virtual unsafe void Reset()
			{
				RawRecordAa* refs = m_Refs;
				// A zero in the list's first 64-bit field makes Reset throw instead of rewinding.
				if (*(long*)refs == 0)
				{
					throw new InvalidOperationException("Enumerator is older than references collection.");
				}
				// The 8-byte cursor is freed before being cleared, so resetting repeatedly does
				// not keep old cursors alive.
				Module1.delete(m_CurRef, 8ul);
				m_CurRef = null;
				GC.KeepAlive(this);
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

		private unsafe EQ_TOKEN.TTokenRefList* m_Refs;

		private bool m_IsPersonal;

		/// <summary>
		/// IsLinked is the inverse of m_IsPersonal.
		/// </summary>
		public bool IsLinked => !m_IsPersonal;

		public virtual bool IsSynchronized
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return false;
			}
		}

		public object SyncRoot => this;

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
