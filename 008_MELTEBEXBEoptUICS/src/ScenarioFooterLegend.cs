using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// Strip under the options chart's footer that explains its colours: with one or two selected
    /// points the option marks (selected point blue, reference or first point gray or purple, other
    /// options light gray); with more, the red and green offset lines against the active point.
    /// </summary>
    public class ScenarioFooterLegend : UserControl
    {
        private BEoptCase _beoptCase;
        private readonly List<Tuple<Brush, string, bool>> _entries = new List<Tuple<Brush, string, bool>>();

        public ScenarioFooterLegend()
        {
            BackColor = Color.White;
            DoubleBuffered = true;
            MouseClick += ScenarioFooterLegend_MouseClick;
        }

        private void ScenarioFooterLegend_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if (e.Button == MouseButtons.Right)
                    ((BEoptEfficiencyCostsChartControl)Parent).ShowContextMenu(this, e.X, e.Y);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        internal void LayoutView(Point loc, int legendHeight)
        {
            Location = loc;
            Width = Parent.Bounds.Width - Left;
            Height = legendHeight;
            Invalidate();
        }

        internal void InitializeView(BEoptCase beoptCase)
        {
            _beoptCase = beoptCase;
            UpdateView();
        }

        /// <summary>
        /// The entries follow the colours the options grid gives its cells for the current number of
        /// selected points.
        /// </summary>
        internal void UpdateView()
        {
            if (_beoptCase == null)
                return;
            _entries.Clear();
            int numSelected = _beoptCase.NumberOfSelectedOutputPoints;
            if (numSelected == 1 || numSelected == 2)
            {
                OutputPoint shown = numSelected == 1 ? _beoptCase.SelectedOutputPoints[0] : _beoptCase.SecondOutputPoint;
                OutputPoint against = numSelected == 1 ? _beoptCase.RefOutputPoint : _beoptCase.FirstOutputPoint;
                bool againstIsRef = numSelected == 1 || _beoptCase.RefOutputPoint.IsSelected;
                _entries.Add(Tuple.Create(Brushes.Blue, shown?.Name + " option", false));
                _entries.Add(Tuple.Create(againstIsRef ? Brushes.Gray : Brushes.Purple, against?.Name + " option", false));
                _entries.Add(Tuple.Create(Brushes.LightGray, "Other options in the design", false));
            }
            else if (numSelected > 2)
            {
                _entries.Add(Tuple.Create(Brushes.Red, "Option later in the list than the active point's", true));
                _entries.Add(Tuple.Create(Brushes.LightGreen, "Option earlier in the list than the active point's", true));
            }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            DrawLegend(e.Graphics);
        }

        /// <summary>
        /// One entry per row: a 12-pixel swatch, or a line for the offset entries, then its text.
        /// </summary>
        private void DrawLegend(Graphics g)
        {
            int y = 4;
            foreach (var entry in _entries)
            {
                if (entry.Item3)
                    g.DrawLine(new Pen(entry.Item1, 2), 10, y + 6, 22, y + 6);
                else
                    g.FillRectangle(entry.Item1, 10, y, 12, 12);
                g.DrawString(entry.Item2, Font, Brushes.Black, 28, y - 1);
                y += 18;
            }
        }

        internal Bitmap ExportImage()
        {
            Bitmap bmp = new Bitmap(Math.Max(Width, 1), Math.Max(Height, 1));
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                DrawLegend(g);
            }
            return bmp;
        }
    }
}
