/*
 * Connects .NET delegates to a COM object's connection point so that three events (progress start,
 * progress next and message out) reach managed handlers. The constructor only stores the
 * container. The first add call runs Init to find the connection point. Each add then advises its
 * own sink helper and keeps it in a list with its cookie. Removing the last helper, or disposing
 * or finalizing, unadvises the sinks, releases the connection point and resets both fields to null
 * so that the next add calls Init again. Every method that changes the fields locks on the
 * instance.
 */
using System;

namespace eDocArrangeDll
{
    [global::System.Runtime.InteropServices.ComVisible(false)]
    [global::System.Diagnostics.DebuggerNonUserCode]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA5122:PInvokesShouldNotBeSafeCriticalFxCopRule")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Portability", "CA1903:UseOnlyApiFromTargetedFramework", MessageId = "System.Object.#ToString()")]
    internal sealed class __MessageControlClass_EventProvider : __MessageControlClass_Event, IDisposable
    {
        /// <summary>
        /// Set by the constructor and read only by Init, so a provider can go back through Init
        /// after a full release.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per add call, and each helper has its cookie and exactly one
        /// non-null delegate field. It is null before the first add and again after the last remove
        /// or a release.
        /// </summary>
        private global::System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// A null value here means not connected, and the add methods use that test to decide
        /// whether Init must run.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Init is called only while m_ConnectionPoint is null, which is also when the helper list
        /// is null, so creating a fresh list here discards nothing.
        /// </summary>
        void Init()
        {
            global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp;
            // These bytes must match the event interface that the COM object exposes through its
            // connection point container.
            global::System.Guid guid = new global::System.Guid(new byte[] {
                189,
                160,
                226,
                184,
                15,
                45,
                9,
                74,
                149,
                166,
                115,
                67,
                223,
                18,
                172,
                122 });
            m_ConnectionPointContainer.FindConnectionPoint(ref guid, out tmp);
            m_ConnectionPoint = (global::System.Runtime.InteropServices.ComTypes.IConnectionPoint)tmp;
            m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }
        public void add_eProgressStart(__MessageControlClass_eProgressStartEventHandler newDelegate)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
                __MessageControlClass_SinkHelper eventSinkHelper = new __MessageControlClass_SinkHelper();
                int cookie = 0;
                // Advise runs before the helper is added to the list. If it throws, the list is
                // unchanged, though a connection point found by Init stays set.
                m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                // The cookie is the only handle that Unadvise accepts, so it is stored with the
                // helper.
                eventSinkHelper.m_dwCookie = cookie;
                eventSinkHelper.m_eProgressStartDelegate = newDelegate;
                // Adding the same delegate twice creates two separate advisories, so the handler
                // runs twice per event and needs two removes.
                m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }
        [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public void remove_eProgressStart(__MessageControlClass_eProgressStartEventHandler oldDelegate)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    // Count is taken before any RemoveAt call. The loop stops at the first match,
                    // so the shift of later items after removal never affects the scan.
                    int index = 0, count = m_aEventSinkHelpers.Count;
                    if (0 < count)
                    {
                        do
                        {
                            __MessageControlClass_SinkHelper eventSinkHelper = (__MessageControlClass_SinkHelper)(m_aEventSinkHelpers[index]);
                            // Helpers created for the other two events have a null field here and
                            // are skipped. Delegate Equals compares the target and the method, so
                            // an equal delegate matches.
                            if (eventSinkHelper.m_eProgressStartDelegate != null && eventSinkHelper.m_eProgressStartDelegate.Equals(oldDelegate))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                // Count is the value from before removal. For example, with the
                                // list [start A, next B], removing A gives count 2, so the
                                // connection stays open for B. With only [start A], count is 1,
                                // and the connection point is released.
                                if (1 < count)
                                    break;
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                        while (++index < count);
                    }
                }
            }
        }
        /// <summary>
        /// Works the same way as add_eProgressStart, but it fills only the helper's eProgressNext
        /// delegate field.
        /// </summary>
        public void add_eProgressNext(__MessageControlClass_eProgressNextEventHandler newDelegate)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
                __MessageControlClass_SinkHelper eventSinkHelper = new __MessageControlClass_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                eventSinkHelper.m_dwCookie = cookie;
                eventSinkHelper.m_eProgressNextDelegate = newDelegate;
                m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }
        /// <summary>
        /// Removes at most one matching helper. If the delegate was never added, the loop ends with
        /// nothing changed.
        /// </summary>
        [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public void remove_eProgressNext(__MessageControlClass_eProgressNextEventHandler oldDelegate)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int index = 0, count = m_aEventSinkHelpers.Count;
                    if (0 < count)
                    {
                        do
                        {
                            __MessageControlClass_SinkHelper eventSinkHelper = (__MessageControlClass_SinkHelper)(m_aEventSinkHelpers[index]);
                            if (eventSinkHelper.m_eProgressNextDelegate != null && eventSinkHelper.m_eProgressNextDelegate.Equals(oldDelegate))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                if (1 < count)
                                    break;
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                        while (++index < count);
                    }
                }
            }
        }
        /// <summary>
        /// Works the same way as the other add methods, for the eMessageOut delegate.
        /// </summary>
        public void add_eMessageOut(__MessageControlClass_eMessageOutEventHandler newDelegate)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
                __MessageControlClass_SinkHelper eventSinkHelper = new __MessageControlClass_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                eventSinkHelper.m_dwCookie = cookie;
                eventSinkHelper.m_eMessageOutDelegate = newDelegate;
                m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }
        /// <summary>
        /// Removing the last helper of any event type releases the whole connection, no matter
        /// which event type it was.
        /// </summary>
        [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public void remove_eMessageOut(__MessageControlClass_eMessageOutEventHandler oldDelegate)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int index = 0, count = m_aEventSinkHelpers.Count;
                    if (0 < count)
                    {
                        do
                        {
                            __MessageControlClass_SinkHelper eventSinkHelper = (__MessageControlClass_SinkHelper)(m_aEventSinkHelpers[index]);
                            if (eventSinkHelper.m_eMessageOutDelegate != null && eventSinkHelper.m_eMessageOutDelegate.Equals(oldDelegate))
                            {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                                if (1 < count)
                                    break;
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                        while (++index < count);
                    }
                }
            }
        }
        /// <summary>
        /// Nothing connects here. Casting the object to IConnectionPointContainer throws
        /// InvalidCastException when the COM object does not support that interface.
        /// </summary>
        public __MessageControlClass_EventProvider(object connectionPointContainerObject)
        {
            m_ConnectionPointContainer = (global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)connectionPointContainerObject;
        }
        /// <summary>
        /// Unadvises every sink and releases the connection point; the finalizer does the same for
        /// a provider that was never disposed.
        /// </summary>
        void ReleaseConnection()
        {
            lock (this)
            {
                // A null value means the provider was never connected or was already released, so
                // calling Dispose twice, or Dispose and then the finalizer, does nothing more.
                if (m_ConnectionPoint == null)
                    return;
                // This unadvises the helpers of all three event types, using the cookies stored by
                // the add methods.
                foreach (__MessageControlClass_SinkHelper eventSinkHelper in m_aEventSinkHelpers)
                    m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
        }
        /// <summary>
        /// Runs only for a provider that was not disposed, and it takes the same instance lock as
        /// the other methods.
        /// </summary>
        ~__MessageControlClass_EventProvider()
        {
            ReleaseConnection();
        }
        public void Dispose()
        {
            this.ReleaseConnection();
            // The connection is already released here, so finalization is suppressed and the
            // release does not repeat on the finalizer thread.
            global::System.GC.SuppressFinalize(this);
        }
    }
}
