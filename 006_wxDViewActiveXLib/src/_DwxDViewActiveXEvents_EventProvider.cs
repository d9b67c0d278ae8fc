/*
 * Wraps a COM connection point container for one event interface: the constructor stores the
 * container, Init looks up the connection point for a fixed interface GUID and starts an empty
 * list of sink helpers, and Dispose calls Release, then suppresses finalization.
 */
#pragma warning disable 1591
namespace wxDViewActiveXLib
{
internal sealed partial class _DwxDViewActiveXEvents_EventProvider : wxDViewActiveXLib._DwxDViewActiveXEvents_Event, global::System.IDisposable
{
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    private System.Collections.ArrayList m_aEventSinkHelpers;
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
            
    private void Init()
    {
    	System.Runtime.InteropServices.ComTypes.IConnectionPoint pconnPoint = null;
    	System.Guid tmpguid = new System.Guid(0x6E82C6A1, 0x9920, 0x4833, 0x96, 0xC5, 0x2F, 0xD4, 0x0F, 0x05, 0xF8, 0x39); 

    	// If the container has no connection point for this GUID, the failing HRESULT surfaces as
    	// an exception.
    	m_ConnectionPointContainer.FindConnectionPoint(ref tmpguid, out pconnPoint);
    	m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pconnPoint;
    	m_aEventSinkHelpers = new System.Collections.ArrayList();
    }

    public _DwxDViewActiveXEvents_EventProvider(object container)
    {
    	// A container that doesn't implement IConnectionPointContainer makes this cast throw
    	// InvalidCastException.
    	m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
    }
    #region IDisposable Members

    public void Dispose()
    {
                this.Release();
                System.GC.SuppressFinalize(this);
    }

    #endregion
}
}
#pragma warning restore 1591
