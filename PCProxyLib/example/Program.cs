using System;
using System.Runtime.InteropServices;
using PCProxyLib;

// Does the runtime's part for the stand-in notifier: makes the event provider that the event
// interface names, adds a handler, has the notifier raise Notify once per argument, then removes
// the handler and disposes the provider.
static class Program
{
    static void Main(string[] args)
    {
        Stubs.CLSPNotifier notifier = new Stubs.CLSPNotifier();
        ComEventInterfaceAttribute events = (ComEventInterfaceAttribute)Attribute.GetCustomAttribute(typeof(_ICLSPNotifierEvents_Event), typeof(ComEventInterfaceAttribute));
        _ICLSPNotifierEvents_Event provider = (_ICLSPNotifierEvents_Event)Activator.CreateInstance(events.EventProvider, notifier);
        _ICLSPNotifierEvents_NotifyEventHandler handler = message => Console.WriteLine("Notify: " + message);

        provider.Notify += handler;
        foreach (string arg in args)
        {
            notifier.RaiseNotify(arg);
        }
        provider.Notify -= handler;
        ((IDisposable)provider).Dispose();
    }
}
