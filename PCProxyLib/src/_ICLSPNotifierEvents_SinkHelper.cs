namespace PCProxyLib
{
    /// <summary>
    /// The sink advised on the notifier's connection point for one handler.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _ICLSPNotifierEvents_SinkHelper : _ICLSPNotifierEvents
    {
        public int m_dwCookie;
        public _ICLSPNotifierEvents_NotifyEventHandler m_NotifyDelegate;

        public void Notify(string message)
        {
            if (m_NotifyDelegate != null)
            {
                m_NotifyDelegate(message);
            }
        }
    }
}
