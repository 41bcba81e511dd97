namespace ModelCenter
{
    // The other half of the event provider: Dispose calls Finalize, which drops every connection.
    internal sealed partial class ITradeStudyEvents_EventProvider
    {
#pragma warning disable CS0465
        private void Finalize()
#pragma warning restore CS0465
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint != null)
                {
                    foreach (ITradeStudyEvents_SinkHelper item in m_aEventSinkHelpers)
                    {
                        m_ConnectionPoint.Unadvise(item.m_dwCookie);
                    }
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    }
}
