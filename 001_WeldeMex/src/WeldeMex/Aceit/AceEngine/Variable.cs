/*
 * Wraps a native equation token that is either linked or personal. While linked, m_Variable points
 * at a token owned elsewhere. Setting IsLinked to false builds a new 128-byte token from the
 * current one, switches m_Variable to it and sets m_IsPersonal.
 */
using System;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class Variable : ScenarioNotifier, IDisposable
	{
		public enum Classification
		{
			ValueID = 0,
			RowID = 1,
			ColumnID = 2,
			DottedID = 3,
			AddressID = 4,
			DottedAddressID = 5,
			MatrixID = 6
		}

		private unsafe EQ_TOKEN* m_Variable;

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
				// Only the linked-to-personal step acts. Setting true, or false on a token that is
				// already personal, changes nothing, so a personal token is never relinked.
				if (!m_IsPersonal && !value)
				{
					EQ_TOKEN* obj = (EQ_TOKEN*)Module1.@new(128ul);
					bool constructed = false;
					EQ_TOKEN* variable;
					try
					{
						if (obj != null)
						{
							variable = Module1.ConstructToken(obj, m_Variable);
						}
						else
						{
							variable = null;
						}
						constructed = true;
					}
					finally
					{
						if (!constructed)
						{
							Module1.delete(obj, 128ul);
						}
					}
					// If the allocation returned null, m_Variable becomes null while m_IsPersonal
					// is still set.
					m_Variable = variable;
					m_IsPersonal = true;
				}
				GC.KeepAlive(this);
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
