/*
 * Releases a group wrapping a native TRiskGroup pointer: explicit Dispose runs Destroy, then
 * suppresses finalization.
 */
using System;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
	public partial class RiskGroup : NativeResource, IDisposable
	{
		private unsafe TRiskGroup* m_Group;

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				Destroy();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
