/*
 * Wraps a COM ActiveX control, located by its class GUID, in a Windows Forms host control and
 * exposes its methods as managed calls. Each public method first checks that the COM interface has
 * been obtained and throws InvalidActiveXStateException if not; otherwise it forwards its
 * arguments unchanged and returns any result as is. AttachInterfaces stores the interface in ocx,
 * CreateSink creates the multicaster and a connection-point cookie on ocx, and DetachSink
 * disconnects that cookie. CreateSink uses ocx, so it depends on AttachInterfaces having set ocx
 * first.
 */
namespace AxwxDViewActiveXLib
{
  /// <summary>
  /// The constructor passes this same GUID to the base class, so the attribute and the constructor
  /// name one COM class.
  /// </summary>
  [System.Windows.Forms.AxHost.ClsidAttribute("{0a3636e1-0967-4423-931e-c03ac0ec8694}")]
  [System.ComponentModel.DesignTimeVisible(true)]
  public class AxwxDViewActiveX : wxDViewActiveXLib.OcxHost
  {
    
    /// <summary>
    /// Stays null until AttachInterfaces casts the hosted object successfully; every forwarding
    /// method tests it before use.
    /// </summary>
    private wxDViewActiveXLib._DwxDViewActiveX ocx;

    /// <summary>
    /// Created with the cookie in CreateSink and kept alive in this field for as long as the
    /// connection exists.
    /// </summary>
    private AxwxDViewActiveXEventMulticaster eventMulticaster;
		
    /// <summary>
    /// The handle DetachSink uses to disconnect; it stays null if CreateSink failed before
    /// assigning it.
    /// </summary>
    private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;

    public AxwxDViewActiveX() : 
        base("0a3636e1-0967-4423-931e-c03ac0ec8694")
    {
            // Registers AboutBox as the host's about-box handler, so that request also goes
            // through the ocx null check.
            this.SetAboutBoxDelegate(this.AboutBox);
    }

    public virtual void AboutBox()
    {
      // The same guard appears in every method, so a call made before the control is attached
      // fails with an exception that names the method rather than with a NullReferenceException.
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.AboutBox();
    }

    public virtual void ClearDatasets()
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearDatasets", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.ClearDatasets();
    }

    /// <summary>
    /// All six arguments go to the control unchecked; data is typed object, so its accepted shape
    /// is left to the COM side.
    /// </summary>
    public virtual void AddDataset(string name, string group, string units, double startTime, double timeStep, object data)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AddDataset", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.AddDataset(name, group, units, startTime, timeStep, data);
    }

    public virtual void SavePerspectiveToFile(string filename)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SavePerspectiveToFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.SavePerspectiveToFile(filename);
    }

    public virtual void LoadPerspectiveFromFile(string filename)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LoadPerspectiveFromFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.LoadPerspectiveFromFile(filename);
    }

    public virtual string GetDViewCtrlProperty(string propName)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDViewCtrlProperty", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      // The string comes straight from the control; a property name it does not know is handled on
      // the COM side.
      string retVal = ocx.GetDViewCtrlProperty(propName);
      return retVal;
    }

    public virtual void SetDViewCtrlProperty(string propName, string propValue)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDViewCtrlProperty", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.SetDViewCtrlProperty(propName, propValue);
    }

    public virtual string GetDViewCtrlPropertyList()
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDViewCtrlPropertyList", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      string retVal = ocx.GetDViewCtrlPropertyList();
      return retVal;
    }

    public virtual void ReadTMY2WeatherFile(string filename)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadTMY2WeatherFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.ReadTMY2WeatherFile(filename);
    }

    public virtual void BeginUpdate()
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BeginUpdate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.BeginUpdate();
    }

    public virtual void EndUpdate()
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EndUpdate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.EndUpdate();
    }

    public virtual void ReadEPWWeatherFile(string filename)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadEPWWeatherFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.ReadEPWWeatherFile(filename);
    }

    public virtual void ReadTMY3WeatherFile(string filename)
    {
      if ((ocx == null))
      {
        throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadTMY3WeatherFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
      }
      ocx.ReadTMY3WeatherFile(filename);
    }

    protected override void CreateSink()
    {
      // Create the event multicaster object that relays events to the client.
      try
      {
        eventMulticaster = new AxwxDViewActiveXEventMulticaster(this);
        // The multicaster must exist first because the cookie registers it as the sink for the
        // event interface on ocx.
        cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(wxDViewActiveXLib._DwxDViewActiveXEvents));
      }
      catch (System.Exception)
      {
      }
    }

    protected override void DetachSink()
    {
      try
      {
        // If CreateSink never set cookie, this throws and the empty catch hides it, so detaching
        // never fails.
        cookie.Disconnect();
      }
      catch (System.Exception)
      {
      }
    }

    protected override void AttachInterfaces()
    {
      try
      {
        // If the hosted object is missing or lacks this interface, the exception is swallowed and
        // ocx stays null, which makes every later call throw InvalidActiveXStateException.
        ocx = ((wxDViewActiveXLib._DwxDViewActiveX)(this.GetOcx()));
      }
      catch (System.Exception)
      {
      }
    }
  }

  
  /// <summary>
  /// ClassInterfaceType.None means no class interface is generated, so COM sees this class only
  /// through the event interface it implements.
  /// </summary>
  [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
  public class AxwxDViewActiveXEventMulticaster : wxDViewActiveXLib._DwxDViewActiveXEvents
  {
    /// <summary>
    /// Holds a reference back to the hosting control, assigned once in the constructor.
    /// </summary>
    private AxwxDViewActiveX parent;

    public AxwxDViewActiveXEventMulticaster(AxwxDViewActiveX parent)
    {
      this.parent = parent;
    }
  }
}
