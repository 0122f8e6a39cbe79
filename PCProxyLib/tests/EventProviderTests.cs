/*
 * Tests the event provider against the stub notifier. ProviderFor builds the provider the way the
 * example program does: it reads the provider type from the event interface's ComEventInterface
 * attribute and constructs it with the container. Each test adds or removes handlers, raises
 * Notify on the stub, and checks which messages each handler's list collected.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using PCProxyLib;
using Stubs;
using Xunit;

public class EventProviderTests
{
    // As the runtime does for a COM object: the event interface names the provider, which gets
    // the object as its connection point container.
    private static _ICLSPNotifierEvents_Event ProviderFor(object container)
    {
        ComEventInterfaceAttribute events = (ComEventInterfaceAttribute)Attribute.GetCustomAttribute(typeof(_ICLSPNotifierEvents_Event), typeof(ComEventInterfaceAttribute));
        // The container is the only constructor argument. An exception thrown by the constructor
        // comes back wrapped in TargetInvocationException, which the last test relies on.
        return (_ICLSPNotifierEvents_Event)Activator.CreateInstance(events.EventProvider, container);
    }

    [Fact]
    public void AHandlerGetsEachNotifyUntilItIsRemoved()
    {
        CLSPNotifier notifier = new CLSPNotifier();
        _ICLSPNotifierEvents_Event provider = ProviderFor(notifier);
        List<string> received = new List<string>();
        _ICLSPNotifierEvents_NotifyEventHandler handler = received.Add;

        provider.Notify += handler;
        notifier.RaiseNotify("one");
        notifier.RaiseNotify("two");
        provider.Notify -= handler;
        // By now the stub holds no sinks, so "three" reaches no handler.
        notifier.RaiseNotify("three");
        Assert.Equal(new[] { "one", "two" }, received);

        // The last removal released the connection point; a new handler finds it again.
        provider.Notify += handler;
        notifier.RaiseNotify("four");
        Assert.Equal(new[] { "one", "two", "four" }, received);
    }

    [Fact]
    public void RemovingOneOfTwoHandlersLeavesTheOther()
    {
        CLSPNotifier notifier = new CLSPNotifier();
        _ICLSPNotifierEvents_Event provider = ProviderFor(notifier);
        List<string> first = new List<string>();
        List<string> second = new List<string>();

        // Each first.Add makes a new delegate, but it equals this one by target and method, so the
        // removal below finds this helper.
        provider.Notify += first.Add;
        provider.Notify += second.Add;
        provider.Notify -= first.Add;
        notifier.RaiseNotify("only the second");
        Assert.Empty(first);
        Assert.Equal(new[] { "only the second" }, second);
    }

    [Fact]
    public void DisposeUnadvisesEverySink()
    {
        CLSPNotifier notifier = new CLSPNotifier();
        _ICLSPNotifierEvents_Event provider = ProviderFor(notifier);
        List<string> received = new List<string>();

        provider.Notify += received.Add;
        // The same method added twice gets two helpers under two cookies, so without Dispose the
        // message below would be recorded twice.
        provider.Notify += received.Add;
        ((IDisposable)provider).Dispose();
        // Any sink still advised would be called here and add to the list.
        notifier.RaiseNotify("after dispose");
        Assert.Empty(received);
    }

    [Fact]
    public void AContainerWithoutConnectionPointsIsRefused()
    {
        // A plain object is no connection point container, so the provider constructor fails with
        // InvalidCastException, which CreateInstance wraps.
        TargetInvocationException refused = Assert.Throws<TargetInvocationException>(() => ProviderFor(new object()));
        Assert.IsType<InvalidCastException>(refused.InnerException);
    }
}
