namespace PCProxyLib
{
    /// <summary>
    /// The notifier's event (source) interface. The type library is not in the project, so it
    /// holds only the event the provider needs.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("7714AEA4-E13A-48A9-B9AB-858FE5E82F4A")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface _ICLSPNotifierEvents
    {
        [System.Runtime.InteropServices.DispId(1)]
        void Notify([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string message);
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _ICLSPNotifierEvents_NotifyEventHandler(string message);

    /// <summary>
    /// The events of _ICLSPNotifierEvents; the runtime makes the provider named here for a COM
    /// object cast to this interface.
    /// </summary>
    [System.Runtime.InteropServices.ComEventInterface(typeof(_ICLSPNotifierEvents), typeof(_ICLSPNotifierEvents_EventProvider))]
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface _ICLSPNotifierEvents_Event
    {
        event _ICLSPNotifierEvents_NotifyEventHandler Notify;
    }
}
