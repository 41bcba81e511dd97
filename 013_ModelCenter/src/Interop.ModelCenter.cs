/*
 * Routes .NET event subscriptions to a COM connection point. Each handler added creates its own
 * sink object, registers it with the connection point through Advise, and stores the returned
 * cookie and the delegate on that sink. When the COM source calls StartToolRun or EndToolRun on a
 * sink, the sink invokes its stored delegate. The provider looks up the connection point on the
 * first add, using a container held only through a weak reference. A remove unadvises the matching
 * sink, and when the last sink goes it releases the connection point so that the next add sets it
 * up again.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Threading;


    /// <summary>
    /// With no generated class interface, COM sees this class only through the ITradeStudyEvents
    /// interface it implements.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class ITradeStudyEvents_SinkHelper : ITradeStudyEvents
    {
        /// <summary>
        /// Only the StartToolRun add accessor sets this field, so a sink carries one delegate and
        /// forwards one event kind.
        /// </summary>
        public ITradeStudyEvents_StartToolRunEventHandler m_StartToolRunDelegate;

        public ITradeStudyEvents_EndToolRunEventHandler m_EndToolRunDelegate;

        /// <summary>
        /// Cookie returned by Advise, which is needed later to Unadvise exactly this sink.
        /// </summary>
        public int m_dwCookie;

        public void StartToolRun()
        {
            // A sink created for EndToolRun has no delegate here, so it ignores this callback.
            if (m_StartToolRunDelegate != null)
            {
                m_StartToolRunDelegate();
                return;
            }
        }

        public void EndToolRun()
        {
            // The same rule applies in reverse: a sink created for StartToolRun ignores
            // EndToolRun.
            if (m_EndToolRunDelegate != null)
            {
                m_EndToolRunDelegate();
                return;
            }
        }

        internal ITradeStudyEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_StartToolRunDelegate = null;
            this.m_EndToolRunDelegate = null;
        }
    }

    internal sealed partial class ITradeStudyEvents_EventProvider : ITradeStudyEvents_Event, IDisposable
    {
        /// <summary>
        /// The provider keeps no strong reference to the COM source, so it does not keep the source
        /// alive.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;

        private System.Collections.ArrayList m_aEventSinkHelpers;

        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint ppCP = null;
            // Interface ID of the event interface whose connection point is requested.
            Guid riid = new Guid(new byte[] { 0xdf, 1, 0xc9, 0xf2, 0x2d, 14, 0x15, 0x47, 0x9d, 0xe9, 230, 0x92, 6, 0xad, 240, 0xc0 });
            ((IConnectionPointContainer)this.m_wkConnectionPointContainer.Target).FindConnectionPoint(ref riid, out ppCP);
            m_ConnectionPoint = (IConnectionPoint)ppCP;
            // The list is created together with the connection point, so the two are either both
            // set or both null.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public event ITradeStudyEvents_StartToolRunEventHandler StartToolRun
        {
            add
            {
                bool tempLockTaken = false;
                try
                {
                    // The ref flag records whether the lock was actually taken, so the finally
                    // block exits only a lock it holds.
                    Monitor.Enter(this, ref tempLockTaken);
                    if (m_ConnectionPoint == null)
                    {
                        // This runs on the first add, and again after the last sink has been
                        // removed.
                        Init();
                    }
                    ITradeStudyEvents_SinkHelper sinkHelper = new ITradeStudyEvents_SinkHelper();
                    int pdwCookie = 0;
                    // The sink is advised before its delegate is stored, so a callback arriving in
                    // between finds a null delegate and does nothing.
                    m_ConnectionPoint.Advise(sinkHelper, out pdwCookie);
                    sinkHelper.m_dwCookie = pdwCookie;
                    sinkHelper.m_StartToolRunDelegate = value;
                    m_aEventSinkHelpers.Add(sinkHelper);
                }
                finally
                {
                    if (tempLockTaken)
                    {
                        Monitor.Exit(this);
                    }
                }
            }
            remove
            {
                bool tempLockTaken = false;
                try
                {
                    Monitor.Enter(this, ref tempLockTaken);
                    // The list is null before any add or after the last remove, so removing a
                    // handler then does nothing.
                    if (m_aEventSinkHelpers != null)
                    {
                        int count = m_aEventSinkHelpers.Count;
                        // The count is read once, and the loop breaks right after RemoveAt, so the
                        // shifted indexes are never visited.
                        for (int i = 0; i < count; i++)
                        {
                            ITradeStudyEvents_SinkHelper item = (ITradeStudyEvents_SinkHelper)m_aEventSinkHelpers[i];
                            // Delegate equality compares the method and the target, so only the
                            // first matching sink is removed and a handler added twice needs two
                            // removes.
                            if ((item.m_StartToolRunDelegate != null) && item.m_StartToolRunDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(item.m_dwCookie);
                                // A count of 1 means this was the only sink of either kind. For
                                // example, with two StartToolRun handlers the first remove sees 2
                                // and keeps the connection, and the second sees 1 and releases it.
                                if (count == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;
                            }
                        }
                    }
                }
                finally
                {
                    if (tempLockTaken)
                    {
                        Monitor.Exit(this);
                    }
                }
            }
        }

        public event ITradeStudyEvents_EndToolRunEventHandler EndToolRun
        {
            add
            {
                bool tempLockTaken = false;
                try
                {
                    Monitor.Enter(this, ref tempLockTaken);
                    // The EndToolRun accessors mirror StartToolRun but fill only the end delegate,
                    // and they share the same list and connection point.
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    ITradeStudyEvents_SinkHelper sinkHelper = new ITradeStudyEvents_SinkHelper();
                    int pdwCookie = 0;
                    m_ConnectionPoint.Advise(sinkHelper, out pdwCookie);
                    sinkHelper.m_dwCookie = pdwCookie;
                    sinkHelper.m_EndToolRunDelegate = value;
                    m_aEventSinkHelpers.Add(sinkHelper);
                }
                finally
                {
                    if (tempLockTaken)
                    {
                        Monitor.Exit(this);
                    }
                }
            }
            remove
            {
                bool tempLockTaken = false;
                try
                {
                    Monitor.Enter(this, ref tempLockTaken);
                    if (m_aEventSinkHelpers != null)
                    {
                        int count = m_aEventSinkHelpers.Count;
                        for (int i = 0; i < count; i++)
                        {
                            ITradeStudyEvents_SinkHelper item = (ITradeStudyEvents_SinkHelper)m_aEventSinkHelpers[i];
                            // A match is checked only against EndToolRun delegates, so a
                            // StartToolRun sink with an equal delegate is never removed here.
                            if ((item.m_EndToolRunDelegate != null) && item.m_EndToolRunDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(item.m_dwCookie);
                                if (count == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;
                            }
                        }
                    }
                }
                finally
                {
                    if (tempLockTaken)
                    {
                        Monitor.Exit(this);
                    }
                }
            }
        }

        /// <summary>
        /// The constructor makes no COM call; the connection point is first requested in Init.
        /// </summary>
        public ITradeStudyEvents_EventProvider(object connectionPointContainerObject)
        {
            this.m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)connectionPointContainerObject, false);
        }

        public void Dispose()
        {
            // This runs the finalization cleanup immediately, and the following call stops the
            // garbage collector from running it a second time.
            this.Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
