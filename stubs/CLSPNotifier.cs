// Stand-in for the LSP notifier, the COM object of a Windows service that is not to be had here.
// It is the connection point container of _ICLSPNotifierEvents: FindConnectionPoint gives its one
// connection point, Advise keeps a sink under a new cookie, Unadvise drops it, and RaiseNotify
// calls Notify on every advised sink, as the service does when it has a message.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace Stubs
{
    public class CLSPNotifier : IConnectionPointContainer, IConnectionPoint
    {
        private const int CONNECT_E_NOCONNECTION = unchecked((int)0x80040200);
        private readonly Dictionary<int, PCProxyLib._ICLSPNotifierEvents> sinks = new Dictionary<int, PCProxyLib._ICLSPNotifierEvents>();
        private int lastCookie;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != typeof(PCProxyLib._ICLSPNotifierEvents).GUID)
            {
                throw new COMException("No connection point for " + riid, CONNECT_E_NOCONNECTION);
            }
            ppCP = this;
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            pdwCookie = ++lastCookie;
            sinks.Add(pdwCookie, (PCProxyLib._ICLSPNotifierEvents)pUnkSink);
        }

        public void Unadvise(int dwCookie)
        {
            if (!sinks.Remove(dwCookie))
            {
                throw new COMException("No sink under cookie " + dwCookie, CONNECT_E_NOCONNECTION);
            }
        }

        public void RaiseNotify(string message)
        {
            foreach (PCProxyLib._ICLSPNotifierEvents sink in new List<PCProxyLib._ICLSPNotifierEvents>(sinks.Values))
            {
                sink.Notify(message);
            }
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotImplementedException();
        }

        public void GetConnectionInterface(out Guid pIID)
        {
            throw new NotImplementedException();
        }

        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
        {
            throw new NotImplementedException();
        }

        public void EnumConnections(out IEnumConnections ppEnum)
        {
            throw new NotImplementedException();
        }
    }
}
