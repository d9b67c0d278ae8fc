/*
 * Declares managed COM interop types for the wxDViewActiveX control. A script-style dispatch
 * interface lists each control operation under a fixed dispatch id. A COM-imported class carries
 * the same signatures as extern members, so calls on a managed instance are forwarded to the
 * unmanaged control. A sealed helper class holds one integer cookie for the control's event source
 * interface.
 */
namespace wxDViewActiveXLib {
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// The interface is dispatch-only (InterfaceIsIDispatch), so the runtime calls each method
    /// through IDispatch::Invoke with its DispId. The dispatch ids, not the member order or names,
    /// must match the control's type library.
    /// </summary>
    [ComImport()]
    [GuidAttribute("291DEDD0-B973-4DD4-A2E2-35B444B6A7DA")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibTypeAttribute(((short)(4096)))]
    public interface _DwxDViewActiveX {
        
        /// <summary>
        /// The id -552 is the standard ActiveX dispatch id for showing a control's About box.
        /// </summary>
        [DispId(-552)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void AboutBox();
        
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void ClearDatasets();
        
        /// <summary>
        /// Name, group and units travel as BSTRs, and the two doubles go by value.
        /// UnmanagedType.Struct on the object parameter passes the data as a VARIANT, so whatever
        /// the managed array or value is must be convertible to a VARIANT.
        /// </summary>
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void AddDataset([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string group, [MarshalAs(UnmanagedType.BStr)] string units, double startTime, double timeStep, [MarshalAs(UnmanagedType.Struct)] object data);
        
        [DispId(3)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void SavePerspectiveToFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(4)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void LoadPerspectiveFromFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        /// <summary>
        /// The property name goes in as a BSTR and the value comes back as a BSTR. Its counterpart
        /// SetDViewCtrlProperty (id 6) takes a name/value pair of BSTRs, and
        /// GetDViewCtrlPropertyList (id 7) returns a single BSTR.
        /// </summary>
        [DispId(5)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDViewCtrlProperty([MarshalAs(UnmanagedType.BStr)] string PropName);
        
        [DispId(6)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void SetDViewCtrlProperty([MarshalAs(UnmanagedType.BStr)] string PropName, [MarshalAs(UnmanagedType.BStr)] string PropValue);
        
        [DispId(7)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDViewCtrlPropertyList();
        
        [DispId(8)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void ReadTMY2WeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        /// <summary>
        /// BeginUpdate and EndUpdate take no arguments and return nothing; they are dispatched as
        /// ids 9 and 10.
        /// </summary>
        [DispId(9)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void BeginUpdate();
        
        [DispId(10)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void EndUpdate();
        
        /// <summary>
        /// The TMY2 (id 8), EPW (id 11) and TMY3 (id 12) readers each take only a file path as a
        /// BSTR; the path is passed to the control as given.
        /// </summary>
        [DispId(11)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void ReadEPWWeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(12)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        void ReadTMY3WeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
    }
    
    /// <summary>
    /// ComImport with ClassInterfaceType.None means the runtime generates no class interface.
    /// Callers reach the control only through the listed interfaces. ComSourceInterfaces names the
    /// event source interface in a string that ends with two null characters, as that attribute's
    /// list format requires.
    /// </summary>
    [ComImport()]
    [GuidAttribute("0A3636E1-0967-4423-931E-C03AC0EC8694")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(((short)(2)))]
    [ComSourceInterfaces("wxDViewActiveXLib._DwxDViewActiveXEvents\0\0")]
    public class wxDViewActiveXClass : _DwxDViewActiveX, wxDViewActiveX, _DwxDViewActiveXEvents_Event {
        
        /// <summary>
        /// Each extern InternalCall member repeats the interface's DispId and marshaling, so
        /// calling it on the class dispatches to the same control method as calling it through
        /// _DwxDViewActiveX.
        /// </summary>
        [DispId(-552)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void AboutBox();
        
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void ClearDatasets();
        
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void AddDataset([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string group, [MarshalAs(UnmanagedType.BStr)] string units, double startTime, double timeStep, [MarshalAs(UnmanagedType.Struct)] object data);
        
        [DispId(3)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void SavePerspectiveToFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(4)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void LoadPerspectiveFromFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(5)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDViewCtrlProperty([MarshalAs(UnmanagedType.BStr)] string PropName);
        
        [DispId(6)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void SetDViewCtrlProperty([MarshalAs(UnmanagedType.BStr)] string PropName, [MarshalAs(UnmanagedType.BStr)] string PropValue);
        
        [DispId(7)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDViewCtrlPropertyList();
        
        [DispId(8)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void ReadTMY2WeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(9)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void BeginUpdate();
        
        [DispId(10)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void EndUpdate();
        
        [DispId(11)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void ReadEPWWeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
        
        [DispId(12)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [PreserveSig()]
        public virtual extern void ReadTMY3WeatherFile([MarshalAs(UnmanagedType.BStr)] string filename);
    }
    
    /// <summary>
    /// FHidden marks the helper as hidden in type library browsers. Because it is sealed and has an
    /// internal constructor, only this assembly can create it.
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)]
    public sealed class _DwxDViewActiveXEvents_SinkHelper : _DwxDViewActiveXEvents {
        
        /// <summary>
        /// Public integer slot for the helper's connection cookie, written and read directly by
        /// callers.
        /// </summary>
        public int m_dwCookie;
        
        internal _DwxDViewActiveXEvents_SinkHelper() {
            // Zero is the starting value of the cookie for every new helper.
            m_dwCookie = 0;
        }
    }
}
