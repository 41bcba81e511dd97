/*
 * Wraps a native token list with the same linked/personal rule as Variable. Setting IsLinked to
 * false fills a new 48-byte list from the current one and makes the wrapper use it from then on.
 */
using System;
using System.Runtime.InteropServices;
namespace WeldeMex.Aceit.AceEngine
{
	public partial class VariableCollection2 : VariableCollection, IDisposable
	{
		private unsafe TTokenList* m_Vars;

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
				// Only the linked-to-personal step acts, so a personal list is never relinked.
				if (!m_IsPersonal && !value)
				{
					TTokenList* obj = (TTokenList*)Module1.@new(48ul);
					bool constructed = false;
					TTokenList* vars;
					try
					{
						if (obj != null)
						{
							TTokenList* vars2 = m_Vars;
							// Both lists are treated as ItemCollection for the copy, and obj
							// itself becomes the new m_Vars.
							Module1.CopyItemCollection((ItemCollection*)obj, (ItemCollection*)vars2);
							vars = obj;
						}
						else
						{
							vars = null;
						}
						constructed = true;
					}
					finally
					{
						if (!constructed)
						{
							Module1.delete(obj, 48ul);
						}
					}
					m_Vars = vars;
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
