/*
 * Holds a COM connection point container and, through Init, looks up the connection point for a
 * fixed interface GUID and creates an empty sink-helper list. The constructor only stores the
 * container, so Init must run before either of those fields is used.
 */
namespace PCProxyLib
{
    internal sealed partial class _ICLSPNotifierEvents_EventProvider : _ICLSPNotifierEvents_Event, System.IDisposable
    {
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            System.Guid g = new System.Guid(new byte[] { 0xa4, 0xae, 0x14, 0x77, 0x3a, 0xe1, 0xa9, 0x48, 0xb9, 0xab, 0x85, 0x8f, 0xe5, 0xe8, 0x2f, 0x4a });
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out m_ConnectionPoint);
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// _ICLSPNotifierEvents_EventProvider constructor.
        /// </summary>
        /// <param name="container"></param>
        public _ICLSPNotifierEvents_EventProvider(object container)
        {
            // The cast throws InvalidCastException when the container does not implement
            // IConnectionPointContainer.
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }

        public void Dispose()
        {
            // Runs the finalizer logic now, and the next line stops the garbage collector from
            // running it again.
            Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
