/*
 * Adapts engine callbacks to a Session. Each callback takes int arguments (a status, a percent, a
 * row, an iteration, or a row plus a case id) and forwards them to the matching Fire method on
 * m_Session. All callbacks except the case-update one return that method's bool result, which is
 * marshalled as a single byte. The constructor creates each delegate once and stores it in a
 * field, so the instances stay referenced for this object's lifetime. Dispose clears m_Session, so
 * a callback that arrives afterwards would throw NullReferenceException.
 */
using System;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    internal partial class SessionEventDelegate : IDisposable
    {
        /// <summary>
        /// Set by the constructor and read by the forwarding handlers; Dispose sets it to null.
        /// </summary>
        private Session m_Session = null;

        public SessionEventDelegate(Session NewSession)
        {
            m_Session = NewSession;

            m_StatusDelegate = new StatusDelegate(FireStatusChange);
            m_CalcProgressDelegate = new CalcProgressDelegate(FireCalcProgress);
            m_CaivProgressDelegate = new CaivProgressDelegate(FireCaivProgress);
            m_FileOpenProgressDelegate = new FileOpenProgressDelegate(FireFileOpenProgress);
            m_RowProgressDelegate = new RowProgressDelegate(FireRowProgress);
            m_CaseUpdateDelegate = new CaseUpdateDelegate(FireCaseUpdate);
            m_IterationProgressDelegate = new IterationProgressDelegate(FireIterationProgress);
        }

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool StatusDelegate(int NewStatus);
        private Delegate m_StatusDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private bool FireStatusChange(int NewStatus)
        {
            // The int is cast straight to Session.EngineStatus, and C# enum casts do no range
            // check, so an undefined status reaches FireEngineStatusChanged as is.
            return m_Session.FireEngineStatusChanged((Session.EngineStatus)NewStatus);
        }

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool CalcProgressDelegate(int Percent);
        private Delegate m_CalcProgressDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool CaivProgressDelegate(int Percent);
        private Delegate m_CaivProgressDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private bool FireCaivProgress(int Percent)
        {
            // The percent is forwarded unchanged; no range check is made here.
            return m_Session.FireCAIVProgress(Percent);
        }

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool FileOpenProgressDelegate(int Percent);
        private Delegate m_FileOpenProgressDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private bool FireFileOpenProgress(int Percent)
        {
            return m_Session.FireFileOpenProgress(Percent);
        }

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool RowProgressDelegate(int Row);
        private Delegate m_RowProgressDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private bool FireRowProgress(int Row)
        {
            return m_Session.FireRowProgress(Row);
        }

        /// <summary>
        /// The only callback that takes two arguments, the row and the case id, and returns no
        /// value.
        /// </summary>
        private delegate void CaseUpdateDelegate(int Row, int CaseID);
        private Delegate m_CaseUpdateDelegate;

        private void FireCaseUpdate(int Row, int CaseID)
        {
            m_Session.FireCaseUpdate(Row, CaseID);
        }

        [return: MarshalAs(UnmanagedType.I1)]
        private delegate bool IterationProgressDelegate(int Iteration);
        private Delegate m_IterationProgressDelegate;

        [return: MarshalAs(UnmanagedType.I1)]
        private bool FireIterationProgress(int Iteration)
        {
            return m_Session.FireIterationProgress(Iteration);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
        {
            if (disposing)
            {
                // Dropping the session first ends this object's reference to it, which is why
                // callbacks must not run after Dispose.
                m_Session = null;

                if (m_StatusDelegate is IDisposable)
                    ((IDisposable)m_StatusDelegate).Dispose();

                if (m_CalcProgressDelegate is IDisposable)
                    ((IDisposable)m_CalcProgressDelegate).Dispose();

                if (m_CaivProgressDelegate is IDisposable)
                    ((IDisposable)m_CaivProgressDelegate).Dispose();

                if (m_FileOpenProgressDelegate is IDisposable)
                    ((IDisposable)m_FileOpenProgressDelegate).Dispose();

                if (m_RowProgressDelegate is IDisposable)
                    ((IDisposable)m_RowProgressDelegate).Dispose();

                if (m_CaseUpdateDelegate is IDisposable)
                    ((IDisposable)m_CaseUpdateDelegate).Dispose();

                if (m_IterationProgressDelegate is IDisposable)
                    ((IDisposable)m_IterationProgressDelegate).Dispose();                    
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
