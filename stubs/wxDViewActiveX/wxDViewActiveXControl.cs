// Stand-in for the time-series viewer's ActiveX control: keeps the datasets it is handed, lists them and plots the selected ones.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace wxDViewActiveXLib
{
    /// <summary>
    /// Each dataset is kept as a double array and each property as a string, and the list box is
    /// rebuilt whenever either changes. The rebuild selects every dataset whose "name (units)" key
    /// appears in the semicolon-separated tsTopSelectedNames property. BeginUpdate and EndUpdate
    /// share a counter, and while it is above zero, changes do not refill the list. Painting scales
    /// all selected non-empty datasets into one box, with tsAxisMax as the right edge when it
    /// parses above the earliest start. Perspectives are saved as key=value lines, and weather
    /// files are refused with NotSupportedException.
    /// </summary>
    [Guid("0A3636E1-0967-4423-931E-C03AC0EC8694")]
    public class wxDViewActiveXControl : Control, wxDViewActiveX
    {
        private class Dataset
        {
            public string Name, Group, Units;
            public double Start, Step;
            public double[] Data;
            // The selection properties name a dataset "name (units)".
            public string Key => Name + " (" + Units + ")";
            public override string ToString() => Group + " | " + Key;
        }

        private static readonly Color[] Colors = { Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple };
        private readonly List<Dataset> _sets = new List<Dataset>();
        private readonly Dictionary<string, string> _props = new Dictionary<string, string>();
        private readonly ListBox _list = new ListBox { Dock = DockStyle.Left, Width = 280, SelectionMode = SelectionMode.MultiExtended, IntegralHeight = false };
        private int _updating;

        public wxDViewActiveXControl()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
            BackColor = Color.White;
            Controls.Add(_list);
            _list.SelectedIndexChanged += (s, e) => Invalidate();
        }

        public void AboutBox() => MessageBox.Show(this, "Time-series viewer stand-in holding " + _sets.Count + " datasets.", "About");

        public void ClearDatasets()
        {
            _sets.Clear();
            Refill();
        }

        public void AddDataset(string name, string group, string units, double startTime, double timeStep, object data)
        {
            double[] values = ((Array)data).Cast<object>().Select(v => Convert.ToDouble(v)).ToArray();
            _sets.Add(new Dataset { Name = name, Group = group, Units = units, Start = startTime, Step = timeStep, Data = values });
            Refill();
        }

        public void SavePerspectiveToFile(string filename) => File.WriteAllLines(filename, _props.Select(p => p.Key + "=" + p.Value));

        public void LoadPerspectiveFromFile(string filename)
        {
            foreach (string line in File.ReadAllLines(filename))
                _props[line.Substring(0, line.IndexOf('='))] = line.Substring(line.IndexOf('=') + 1);
            Refill();
        }

        public string GetDViewCtrlProperty(string PropName) => _props.TryGetValue(PropName, out string value) ? value : "";

        public void SetDViewCtrlProperty(string PropName, string PropValue)
        {
            _props[PropName] = PropValue;
            Refill();
        }

        public string GetDViewCtrlPropertyList() => string.Join(";", _props.Keys);

        public void ReadTMY2WeatherFile(string filename) => throw new NotSupportedException("The viewer stand-in reads no weather files.");

        public void ReadEPWWeatherFile(string filename) => throw new NotSupportedException("The viewer stand-in reads no weather files.");

        public void ReadTMY3WeatherFile(string filename) => throw new NotSupportedException("The viewer stand-in reads no weather files.");

        public void BeginUpdate() => _updating++;

        public void EndUpdate()
        {
            _updating--;
            Refill();
        }

        // Lists the datasets and selects those named in tsTopSelectedNames ("a (u);b (v);").
        private void Refill()
        {
            if (_updating > 0)
                return;
            string[] selected = GetDViewCtrlProperty("tsTopSelectedNames").Split(';');
            _list.BeginUpdate();
            _list.Items.Clear();
            foreach (Dataset d in _sets)
                _list.SetSelected(_list.Items.Add(d), selected.Contains(d.Key));
            _list.EndUpdate();
            Invalidate();
        }

        // Plots the selected datasets against time, from the earliest start to tsAxisMax (or the last sample).
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            List<Dataset> sel = _list.SelectedItems.Cast<Dataset>().Where(d => d.Data.Length > 0).ToList();
            Rectangle r = new Rectangle(_list.Width + 60, 20, Width - _list.Width - 80, Height - 50);
            if (sel.Count == 0 || r.Width < 10 || r.Height < 10)
                return;
            double x0 = sel.Min(d => d.Start);
            if (!double.TryParse(GetDViewCtrlProperty("tsAxisMax"), NumberStyles.Float, CultureInfo.InvariantCulture, out double x1) || x1 <= x0)
                x1 = sel.Max(d => d.Start + d.Step * (d.Data.Length - 1));
            double y0 = sel.Min(d => d.Data.Min()), y1 = sel.Max(d => d.Data.Max());
            if (x1 <= x0) x1 = x0 + 1;
            if (y1 <= y0) y1 = y0 + 1;
            Graphics g = e.Graphics;
            g.DrawRectangle(Pens.Gray, r);
            g.DrawString(y1.ToString("G4"), Font, Brushes.Black, _list.Width + 5, r.Top);
            g.DrawString(y0.ToString("G4"), Font, Brushes.Black, _list.Width + 5, r.Bottom - Font.Height);
            g.DrawString(x0.ToString("G6"), Font, Brushes.Black, r.Left, r.Bottom + 5);
            g.DrawString(x1.ToString("G6"), Font, Brushes.Black, r.Right - 40, r.Bottom + 5);
            g.SetClip(r);
            for (int n = 0; n < sel.Count; n++)
            {
                Dataset d = sel[n];
                PointF[] pts = d.Data.Select((v, i) => new PointF(
                    r.Left + (float)((d.Start + i * d.Step - x0) / (x1 - x0) * r.Width),
                    r.Bottom - (float)((v - y0) / (y1 - y0) * r.Height))).ToArray();
                using (Pen pen = new Pen(Colors[n % Colors.Length]))
                using (Brush brush = new SolidBrush(pen.Color))
                {
                    if (pts.Length > 1)
                        g.DrawLines(pen, pts);
                    g.DrawString(d.ToString(), Font, brush, r.Left + 5, r.Top + 5 + n * Font.Height);
                }
            }
        }
    }
}
