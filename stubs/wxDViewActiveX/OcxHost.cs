// Stand-in for System.Windows.Forms.AxHost, whose window Mono does not make off Windows: makes the class whose Guid is the CLSID and hosts it as a child.
using System;
using System.Linq;
using System.Windows.Forms;

namespace wxDViewActiveXLib
{
    public class OcxHost : Control
    {
        private readonly Control _ocx;

        protected OcxHost(string clsid)
        {
            Guid id = new Guid(clsid);
            _ocx = (Control)Activator.CreateInstance(typeof(OcxHost).Assembly.GetTypes().First(t => t.IsClass && !t.IsImport && t.GUID == id));
            _ocx.Dock = DockStyle.Fill;
            Controls.Add(_ocx);
        }

        public object GetOcx() => _ocx;

        // Nothing shows an about box here, so the delegate is not kept.
        protected void SetAboutBoxDelegate(Action aboutBox) { }

        protected virtual void AttachInterfaces() { }

        // Never called: without COM there is no connection point, and under Mono a made (and
        // failed) AxHost.ConnectionPointCookie throws in its finalizer, which ends the process.
        protected virtual void CreateSink() { }

        protected virtual void DetachSink() { }

        protected override void OnHandleCreated(EventArgs e)
        {
            AttachInterfaces();
            base.OnHandleCreated(e);
        }
    }
}
