// Stand-in for OpenTK's GLControl (the separate OpenTK.GLControl package): a WinForms control holding an OpenTK 2.0 GL context.
using System;
using System.Reflection;
using System.Windows.Forms;
using OpenTK.Graphics;
using OpenTK.Platform;

namespace OpenTK
{
    public class GLControl : UserControl
    {
        static bool toolkitReady, glUnavailable;
        readonly GraphicsMode mode;
        IGraphicsContext context;
        IWindowInfo window;
        bool vsync;

        public GLControl() : this(GraphicsMode.Default) { }

        public GLControl(GraphicsMode mode)
        {
            // A null mode is stored here without any check, unlike OpenTK's GLControl, whose
            // constructor throws ArgumentNullException for a null GraphicsMode.
            this.mode = mode;
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            DoubleBuffered = false;
        }

        public bool VSync
        {
            get { return vsync; }
            set
            {
                vsync = value;
                if (context == null) return;
                MakeCurrent();
                context.SwapInterval = value ? 1 : 0;
            }
        }

        public void MakeCurrent()
        {
            if (context != null) context.MakeCurrent(window);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            if (!DesignMode && !glUnavailable) CreateContext();
            base.OnHandleCreated(e);
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            if (context != null) context.Dispose();
            if (window != null) window.Dispose();
            context = null;
            window = null;
            base.OnHandleDestroyed(e);
        }

        // With a GL context the whole surface is GL's; without one the control shows its background.
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            if (context == null) base.OnPaintBackground(e);
        }

        void CreateContext()
        {
            try
            {
                if (!toolkitReady) Toolkit.Init(new ToolkitOptions { Backend = PlatformBackend.PreferNative });
                toolkitReady = true;
                window = CreateWindowInfo();
                context = new GraphicsContext(mode, window);
                context.MakeCurrent(window);
                context.LoadAll();
                context.SwapInterval = vsync ? 1 : 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("GLControl: no GL context, drawing disabled: " + ex.Message);
                glUnavailable = true;
                if (context != null) context.Dispose();
                context = null;
                window = null;
            }
        }

        IWindowInfo CreateWindowInfo()
        {
            if (Configuration.RunningOnWindows) return Utilities.CreateWindowsWindowInfo(Handle);
            // Mono's X11 WinForms driver owns the display connection; its static fields name it.
            Type x11 = Type.GetType("System.Windows.Forms.XplatUIX11, System.Windows.Forms", true);
            const BindingFlags flags = BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public;
            IntPtr display = (IntPtr)x11.GetField("DisplayHandle", flags).GetValue(null);
            int screen = (int)x11.GetField("ScreenNo", flags).GetValue(null);
            IntPtr root = (IntPtr)x11.GetField("RootWindow", flags).GetValue(null);
            // OpenTK picks the GLX visual from the GraphicsMode itself, so no XVisualInfo is passed.
            return Utilities.CreateX11WindowInfo(display, screen, Handle, root, IntPtr.Zero);
        }
    }
}
