/*
 * Wraps a COM connection point container so that events of the _DWbocxEvents interface can be
 * reached. The constructor only keeps the container. Init later looks up the connection point for
 * the interface ID it builds and creates an empty list for sink helpers.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace WBOCXLib
{
    internal sealed partial class _DWbocxEvents_EventProvider : _DWbocxEvents_Event, IDisposable
    {
        // Fields
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private UCOMIConnectionPoint m_ConnectionPoint;

        // Methods
        private void Init()
        {
            UCOMIConnectionPoint ppCP = null;
            Guid riid = new Guid(new byte[] { 
                240, 140, 14, 0xd3, 200, 0xe2, 0x52, 0x41, 0x87, 0xe7, 0xf2, 0x4b, 0x70, 0x7c, 0xe7, 0x8f
             });
            // Init must run before m_ConnectionPoint or m_aEventSinkHelpers is used, because the
            // constructor leaves both null.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        public _DWbocxEvents_EventProvider(object RCWOfConnectionPointContainer)
        {
            // A cast exception is thrown here if the object does not implement
            // UCOMIConnectionPointContainer.
            this.m_ConnectionPointContainer = (UCOMIConnectionPointContainer)RCWOfConnectionPointContainer;
        }

        public void Dispose()
        {
            GC.SuppressFinalize(this);
        }
    }
}
