/*
 * Keeps connection-point state for the control's _DCVEACEvents_Event interface. The constructor
 * stores the given COM object as a connection-point container, and Init asks that container for
 * the connection point of the event interface and starts an empty list for sink helpers.
 */
namespace CVEACLib
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    internal sealed class _DCVEACEvents_EventProvider : _DCVEACEvents_Event, IDisposable
    {
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private UCOMIConnectionPoint m_ConnectionPoint;
        
        private void Init()
        {
            UCOMIConnectionPoint tmpConnectionPoint = null;
            // The bytes form the event interface's IID, which FindConnectionPoint takes by
            // reference.
            Guid tmpIID = new Guid(new byte[] { 75, 76, 24, 14, 106, 203, 88, 64, 148, 56, 5, 74, 46, 156, 232, 28 });
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint); m_ConnectionPoint = tmpConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        
        public _DCVEACEvents_EventProvider(Object RCW)
        {
            // The cast throws InvalidCastException if the object exposes no connection-point
            // container.
            m_ConnectionPointContainer = (UCOMIConnectionPointContainer)RCW;
        }
        
        public void Dispose()
        {
            // The provider has no finalizer of its own (object.Finalize does nothing), and C# refuses
            // a direct call of it.
            GC.SuppressFinalize(this);
        }
    }
}
