/*
 * Connects managed Notify handlers to a COM connection point. Each added handler gets its own sink
 * helper, which is advised on the connection point, and the returned cookie is kept on that
 * helper. Removing a handler unadvises the first helper whose delegate equals it. Add, remove and
 * Finalize all lock the provider, because they share the connection point and the helper list.
 * Init sets these up when no connection point is held, and removing the last helper drops both, so
 * a later add calls Init again.
 */
namespace PCProxyLib
{
    internal sealed partial class _ICLSPNotifierEvents_EventProvider
    {
        public event _ICLSPNotifierEvents_NotifyEventHandler Notify
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    _ICLSPNotifierEvents_SinkHelper helper = new _ICLSPNotifierEvents_SinkHelper();
                    // Advise fills the helper's cookie before the delegate is set. The helper
                    // joins the list only after Advise returns, so an Advise that throws leaves no
                    // entry that would need unadvising later.
                    m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                    helper.m_NotifyDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
            }
            remove
            {
                lock (this)
                {
                    // With no helper list there is nothing to unadvise, so removing a handler here
                    // does nothing.
                    if (m_aEventSinkHelpers == null)
                    {
                        return;
                    }
                    for (int i = 0; i < m_aEventSinkHelpers.Count; i++)
                    {
                        _ICLSPNotifierEvents_SinkHelper helper = (_ICLSPNotifierEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Delegates compare equal by target and method, so a handler added twice
                        // matches its first helper only, and the break leaves the second one
                        // advised.
                        if (helper.m_NotifyDelegate != null && helper.m_NotifyDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Nulling both fields after the release makes the next add see no
                            // connection point and call Init, instead of advising on a released
                            // object.
                            if (m_aEventSinkHelpers.Count == 0)
                            {
                                ReleaseConnectionPoint();
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        // Called by Dispose as the finalizer's work: unadvises every sink and releases the
        // connection point, swallowing any error. Dispose calls it by name, so it is no destructor.
#pragma warning disable CS0465
        public void Finalize()
#pragma warning restore CS0465
        {
            lock (this)
            {
                try
                {
                    // A null connection point means the last removal already unadvised and
                    // released everything, so there is nothing left to do.
                    if (m_ConnectionPoint != null)
                    {
                        foreach (_ICLSPNotifierEvents_SinkHelper helper in m_aEventSinkHelpers)
                        {
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        }
                        ReleaseConnectionPoint();
                    }
                }
                catch (System.Exception)
                {
                }
            }
        }

        // Only a COM object holds a reference to release; a managed connection point has none.
        private void ReleaseConnectionPoint()
        {
            if (System.Runtime.InteropServices.Marshal.IsComObject(m_ConnectionPoint))
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
            }
        }
    }
}
