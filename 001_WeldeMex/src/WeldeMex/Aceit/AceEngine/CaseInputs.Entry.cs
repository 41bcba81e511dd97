/*
 * Wraps one native case entry. Each constructor allocates a 104-byte native block with
 * Module1.@new and builds the entry in place, either from Source or with the default form. The
 * resulting pointer is kept in m_Entry. Dispose(true) destroys the entry through ReleaseNative,
 * while Dispose(false) releases nothing.
 */
using System;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseInputs
	{
		public partial class Entry : IDisposable
		{
			private unsafe TCase.TEntry* m_Entry;

			public static int TOTAL_ENTRY = Module1.TotalEntry;

			public enum Type
			{
				Input,
				Actual,
				Override
			}

			public unsafe Entry(TCase.TEntry* Source)
			{
				TCase.TEntry* ptr = (TCase.TEntry*)Module1.@new(104ul);
				bool constructed = false;
				TCase.TEntry* entry;
				try
				{
					if (ptr != null)
					{
						entry = Module1.ConstructEntry(ptr, Source);
					}
					else
					{
						entry = null;
					}
					// The flag is set only after ConstructEntry returns, so the finally block
					// frees the raw 104-byte block only when construction threw.
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						Module1.delete(ptr, 104ul);
					}
				}
				m_Entry = entry;
				GC.KeepAlive(this);
			}

			public unsafe Entry()
			{
				TCase.TEntry* ptr = (TCase.TEntry*)Module1.@new(104ul);
				bool constructed = false;
				TCase.TEntry* entry;
				try
				{
					if (ptr != null)
					{
						entry = Module1.ConstructEntry(ptr);
					}
					else
					{
						entry = null;
					}
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						Module1.delete(ptr, 104ul);
					}
				}
				m_Entry = entry;
				GC.KeepAlive(this);
			}

			private unsafe void ReleaseNative()
			{
				TCase.TEntry* entry = m_Entry;
				// A null m_Entry, left when the allocation returned null, is skipped rather than
				// destroyed.
				if (entry != null)
				{
					Module1.DestroyEntry(entry, 1u);
				}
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
	}
}
