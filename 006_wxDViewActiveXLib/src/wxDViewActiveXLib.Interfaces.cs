/*
 * Declares the COM interop types for an ActiveX control: the control interface combines its
 * dispatch interface with an event interface, and a provider class unadvises its event sinks from
 * a connection point.
 */
namespace wxDViewActiveXLib {
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [GuidAttribute("291DEDD0-B973-4DD4-A2E2-35B444B6A7DA")]
    public interface wxDViewActiveX : _DwxDViewActiveX, _DwxDViewActiveXEvents_Event {
    }
    
    [ComImport()]
    [GuidAttribute("6E82C6A1-9920-4833-96C5-2FD40F05F839")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DwxDViewActiveXEvents {
    }
    
    [ComVisible(false)]
    [ComEventInterface(typeof(_DwxDViewActiveXEvents), typeof(_DwxDViewActiveXEvents_EventProvider))]
    public interface _DwxDViewActiveXEvents_Event {
    }
    
    internal sealed partial class _DwxDViewActiveXEvents_EventProvider {
        
        /// <summary>
        /// The finalizer calls Release, so the sinks are unadvised even when Dispose was never
        /// called.
        /// </summary>
        ~_DwxDViewActiveXEvents_EventProvider() {
            this.Release();
        }
        
        // Unadvises every sink; Dispose calls it too, since C# cannot call the finalizer directly.
        private void Release() {
            // Returns at once once the connection point has been released or was never set, so
            // repeated calls do nothing.
            if (m_ConnectionPoint == null) return;
            foreach (_DwxDViewActiveXEvents_SinkHelper sink in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(sink.m_dwCookie);
            m_aEventSinkHelpers.Clear();
            Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
        }
    }
}
