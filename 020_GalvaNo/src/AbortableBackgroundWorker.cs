/*
 * Extends BackgroundWorker so running work can be stopped by aborting its thread: OnDoWork records
 * the executing thread for Abort, and turns the resulting ThreadAbortException into a cancelled
 * result instead of an error.
 */
using System.ComponentModel;
using System.Threading;

 
namespace GalvaNo
{
	public class AbortableBackgroundWorker : BackgroundWorker
	{
        #region vars

        private Thread workerThread;

        #endregion vars

        #region protecteds

        protected override void OnDoWork(DoWorkEventArgs e)
		{
			workerThread = Thread.CurrentThread;
			try
			{
				base.OnDoWork(e);
			}
			catch (ThreadAbortException)
			{
				e.Cancel = true; //We must set Cancel property to true!
                Thread.ResetAbort(); //Prevents ThreadAbortException propagation
			}
			finally
			{
				workerThread = null;
			}
		}

        #endregion protecteds

        #region publics

        public void Abort() 
        {
            if (workerThread != null)
            {
                workerThread.Abort();
                // Clearing the field means a second Abort call does nothing.
                workerThread = null;
            }
        }

        #endregion publics
    }
}
