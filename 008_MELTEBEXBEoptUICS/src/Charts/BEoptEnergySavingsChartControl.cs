/*
 * Draws a scatter chart of a case's output points with GDI+. Each point's X and Y values come from
 * the currently chosen metrics. Menu items and the public setters change metrics or display flags
 * through MenuStateChanged, which re-checks the menu items, recomputes the axis ranges when an
 * axis changed, repaints, and notifies listeners. OnPaint recomputes the ranges and calls
 * DrawChart, which also stores the plot rectangle that ToScreen and the click hit test use, so a
 * click is matched against the layout of the last drawing. Clicks set selection flags on the
 * case's points and report them to the parent view, and the data or image can be copied or saved.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.UICS.Properties;
using Action = System.Action;
using Metric = MELTEBEX.BEopt.BEoptCommon.CommonEnums.EnumCostEnergyMetric;

namespace MELTEBEX.BEopt.UICS.Charts
{
    /// <summary>
    /// The cost/energy graph: every output point of the case at its X (energy) and Y (cost)
    /// metric, the optimal line through the optimal points, and optionally the lines from the
    /// reference point to each other point. Clicking a point selects it (Ctrl adds it).
    /// </summary>
    public class BEoptEnergySavingsChartControl : UserControl
    {
        public event MaximizeStateChangedEventHandler MaximizeStateChangedEvent;
        public delegate void OnMenuStateChangedDelegate(BEoptCase aCase);
        public event OnMenuStateChangedDelegate OnMenuStateChanged;
        /// <summary>
        /// Raised after an axis metric or a scale changes, once the ranges have been recomputed, so
        /// handlers reading XAxisMin and the other bounds see the new values.
        /// </summary>
        internal event Action AxisChanged;
        /// <summary>
        /// Raised by UpdateRanges with both metrics and the new X and Y bounds, but only when at
        /// least one of the four bounds differs from its previous value.
        /// </summary>
        internal event Action<Metric, Metric, double, double, double, double> DisplayedValuesChanged;

        // Texts match the main form's Cost/Energy Graph menu, which is synced to this one by text.
        private static readonly Tuple<Metric, string>[] YMetrics =
        {
            Tuple.Create(Metric.AnnualizedCosts, "Energy Related Costs, Annualized ($/yr)"),
            Tuple.Create(Metric.NetPresentValue, "Energy Related Costs, Net Present Value ($)"),
            Tuple.Create(Metric.LifeCycleCost, "Energy Related Costs, Life Cycle Cost ($)"),
            Tuple.Create(Metric.SimplePayback, "Payback, Simple (yrs)"),
            Tuple.Create(Metric.ModifiedPayback, "Payback, Modified (yrs)"),
            Tuple.Create(Metric.InternalRateOfReturn, "&Internal Rate of Return (%)"),
            Tuple.Create(Metric.ModifiedInternalRateOfReturn, "Modified Internal Rate of Return (%)"),
            Tuple.Create(Metric.LevelizedCostOfEnergySource, "Levelized Cost of Energy, Source ($/MBtu)")
        };
        /// <summary>
        /// Each entry becomes a check item in the X-Axis submenu, tagged with its metric; the array
        /// order is the menu order.
        /// </summary>
        private static readonly Tuple<Metric, string>[] XMetrics =
        {
            Tuple.Create(Metric.SiteEnergyUseAbs, "Site Energy Consumption (MBtu/yr)"),
            Tuple.Create(Metric.SiteEnergySavingsAbs, "Site Energy Savings (MBtu/yr)"),
            Tuple.Create(Metric.SiteEnergySavingsPercent, "Site Energy Savings (%/yr)"),
            Tuple.Create(Metric.SourceEnergyUseAbs, "Source Energy Consumption (MBtu/yr)"),
            Tuple.Create(Metric.SourceEnergySavingsAbs, "Source Energy Savings (MBtu/yr)"),
            Tuple.Create(Metric.SourceEnergySavingsPercent, "Source Energy Savings (%/yr)"),
            Tuple.Create(Metric.CO2UseAbs, "CO2e Emissions (Lbs/yr)"),
            Tuple.Create(Metric.CO2SavingsAbs, "CO2e Savings (Lbs/yr)"),
            Tuple.Create(Metric.CO2SavingsPercent, "CO2e Savings (%/yr)")
        };

        /// <summary>
        /// Radius in pixels of a drawn point; a selected point is inflated by 2 on each side,
        /// making it 10 pixels across instead of 6.
        /// </summary>
        private const int PointRadius = 3;
        /// <summary>
        /// Null until InitializeView receives a non-null case; drawing, clicking and exporting all
        /// check it before touching points.
        /// </summary>
        private BEoptCase _beoptCase;
        private bool _isMaximized;
        /// <summary>
        /// Plot area in pixels, set on every DrawChart call; ToScreen maps values into it, so hit
        /// testing depends on the most recent drawing.
        /// </summary>
        private Rectangle _plot;
        /// <summary>
        /// Axis bounds set by UpdateRanges; ToScreen divides by max minus min, and AxisRange's
        /// padding keeps that span positive whenever no fixed scale is set.
        /// </summary>
        private double _xMin, _xMax, _yMin, _yMax;
        private readonly ContextMenuStrip contextMenuStrip1 = new ContextMenuStrip();
        private readonly ToolStripMenuItem yAxisToolStripMenuItem = new ToolStripMenuItem("Y-Axis");
        private readonly ToolStripMenuItem xAxisToolStripMenuItem = new ToolStripMenuItem("X-Axis");
        /// <summary>
        /// CheckOnClick toggles these items before their Click handlers run, and the handlers read
        /// the already toggled state.
        /// </summary>
        private readonly ToolStripMenuItem hideGraphPointsToolStripMenuItem = new ToolStripMenuItem("Hide Graph Points") { CheckOnClick = true };
        private readonly ToolStripMenuItem hideLowerBoundaryToolStripMenuItem = new ToolStripMenuItem("Hide Optimal Line") { CheckOnClick = true };
        private readonly ToolStripMenuItem showOptionSensitivityToolStripMenuItem = new ToolStripMenuItem("Show Option Sensitivities") { CheckOnClick = true };
        /// <summary>
        /// Anchored to the top-right corner so both buttons follow the right edge when the control
        /// is resized.
        /// </summary>
        private readonly Button btnMaximize = new Button { Image = Resources.Maximize, Size = new Size(22, 20), Anchor = AnchorStyles.Top | AnchorStyles.Right };
        private readonly Button btnMenu = new Button { Image = Resources.Menu, Size = new Size(22, 20), Anchor = AnchorStyles.Top | AnchorStyles.Right };

        public Metric XAxisMetric { get; private set; }
        public Metric YAxisMetric { get; private set; }
        /// <summary>
        /// By default points and the optimal line are shown and sensitivity lines are hidden.
        /// </summary>
        public bool ShowGraphPoints { get; private set; } = true;
        public bool ShowLowerBoundary { get; private set; } = true;
        public bool ShowOptionSensitivity { get; private set; }
        /// <summary>
        /// Read-only copies of the current bounds for other code in this assembly.
        /// </summary>
        internal double XAxisMin { get { return _xMin; } }
        internal double XAxisMax { get { return _xMax; } }
        internal double YAxisMin { get { return _yMin; } }
        internal double YAxisMax { get { return _yMax; } }

        public BEoptEnergySavingsChartControl()
        {
            BackColor = Color.White;
            // Double buffering avoids flicker, since every state change repaints the whole chart.
            DoubleBuffered = true;
            // The foreach variable is fresh on each pass, so each lambda sets its own metric; the
            // Internal Rate of Return item is built and tagged but hidden.
            foreach (var m in YMetrics)
                yAxisToolStripMenuItem.DropDownItems.Add(new ToolStripMenuItem(m.Item2, null, (s, e) => SetYaxis(m.Item1)) { CheckOnClick = true, Tag = m.Item1, Visible = m.Item1 != Metric.InternalRateOfReturn });
            foreach (var m in XMetrics)
                xAxisToolStripMenuItem.DropDownItems.Add(new ToolStripMenuItem(m.Item2, null, (s, e) => SetXaxis(m.Item1)) { CheckOnClick = true, Tag = m.Item1 });
            hideGraphPointsToolStripMenuItem.Click += HideGraphPointsToolStripMenuItem_Click;
            hideLowerBoundaryToolStripMenuItem.Click += HideLowerBoundaryToolStripMenuItem_Click;
            showOptionSensitivityToolStripMenuItem.Click += ShowOptionSensitivitiesToolStripMenuItem_Click;
            ToolStripMenuItem graphDisplay = new ToolStripMenuItem("Graph &Display");
            // Everything that changes what the chart shows is grouped under one Graph Display
            // submenu, with copy, export and help below it.
            graphDisplay.DropDownItems.AddRange(new ToolStripItem[] { yAxisToolStripMenuItem, xAxisToolStripMenuItem, hideGraphPointsToolStripMenuItem, hideLowerBoundaryToolStripMenuItem, showOptionSensitivityToolStripMenuItem, new ToolStripMenuItem("Set Scales...", null, SetScaleToolStripMenuItem_Click) });
            contextMenuStrip1.Items.AddRange(new ToolStripItem[] { graphDisplay, new ToolStripSeparator(),
                new ToolStripMenuItem("&Copy Image", null, CopyImageToolStripMenuItem_Click), new ToolStripMenuItem("Export &Image", null, CopyToolStripMenuItem_Click),
                new ToolStripMenuItem("Copy D&ata", null, CopyDataToolStripMenuItem_Click), new ToolStripMenuItem("&Export Data", null, ExportDataToolStripMenuItem_Click),
                new ToolStripMenuItem("&Help", null, HelpToolStripMenuItem_Click) });
            ContextMenuStrip = contextMenuStrip1;
            // Positions are computed from the width at construction; the anchors keep the buttons
            // at the right edge afterwards.
            btnMaximize.Location = new Point(Width - 23, 0);
            btnMenu.Location = new Point(Width - 44, 0);
            btnMaximize.Click += BtnMaximize_Click;
            // Opens the same context menu as a right click, just below the menu button.
            btnMenu.Click += (s, e) => contextMenuStrip1.Show(btnMenu, new Point(0, btnMenu.Bounds.Bottom));
            Controls.Add(btnMaximize);
            Controls.Add(btnMenu);
            MouseClick += BEoptEnergySavingsChartControl_MouseClick;
        }

        /// <summary>
        /// The axes start at the case's optimization metrics; later calls keep the graph's own.
        /// </summary>
        internal void InitializeView(BEoptCase beoptCase)
        {
            // A null case is ignored, leaving the current view and axes unchanged.
            if (beoptCase == null)
                return;
            // Only the first case sets the axes from its optimization metrics; a later case keeps
            // whatever axes the user has chosen.
            if (_beoptCase == null)
            {
                XAxisMetric = beoptCase.OptimizationXmetric;
                YAxisMetric = beoptCase.OptimizationYmetric;
            }
            _beoptCase = beoptCase;
            // Menus are synced first, then ranges are recomputed (possibly raising
            // DisplayedValuesChanged), then a repaint is requested.
            UpdateMenus();
            UpdateRanges();
            Invalidate();
        }

        /// <summary>
        /// The top-left part of the output view: 3/7 of its width and half its height.
        /// </summary>
        internal void LayoutView(Size parentSize)
        {
            if (!_isMaximized)
            {
                // For example, a 700 by 500 parent gives a 300 by 250 chart.
                Width = parentSize.Width * 3 / 7;
                Height = parentSize.Height / 2;
            }
            else
            {
                // When maximized, the chart fills the parent and is raised above its sibling
                // views.
                Size = parentSize;
                BringToFront();
            }
            Location = Point.Empty;
            BorderStyle = BorderStyle.FixedSingle;
            Invalidate();
        }

        internal void SelectedOutputPointsChanged(object sender, SelectedOutputPointsChangedEventArgs e)
        {
            // A selection change leaves the ranges alone and only needs a repaint.
            Invalidate();
        }

        private void UpdateMenus()
        {
            // Only the item whose tag equals the current metric stays checked; the two Hide items
            // show the inverse of their Show flags.
            foreach (ToolStripMenuItem item in yAxisToolStripMenuItem.DropDownItems)
                item.Checked = (Metric)item.Tag == YAxisMetric;
            foreach (ToolStripMenuItem item in xAxisToolStripMenuItem.DropDownItems)
                item.Checked = (Metric)item.Tag == XAxisMetric;
            hideGraphPointsToolStripMenuItem.Checked = !ShowGraphPoints;
            hideLowerBoundaryToolStripMenuItem.Checked = !ShowLowerBoundary;
            showOptionSensitivityToolStripMenuItem.Checked = ShowOptionSensitivity;
        }

        /// <summary>
        /// With inClickEvent false the graph updates itself without raising OnMenuStateChanged;
        /// with true it also raises that event, provided a case is loaded.
        /// </summary>
        private void MenuStateChanged(bool inClickEvent, bool axisChanged)
        {
            UpdateMenus();
            if (axisChanged)
            {
                // Ranges are recomputed before AxisChanged fires so listeners see the bounds for
                // the new metric.
                UpdateRanges();
                AxisChanged?.Invoke();
            }
            Invalidate();
            if (inClickEvent && _beoptCase != null)
                OnMenuStateChanged?.Invoke(_beoptCase);
        }

        /// <summary>
        /// Applies any metric, whether or not it appears in the menu, and always treats the change
        /// as an axis change.
        /// </summary>
        public void SetXaxis(Metric metric, bool inClickEvent = true)
        {
            XAxisMetric = metric;
            MenuStateChanged(inClickEvent, true);
        }

        public void SetYaxis(Metric metric, bool inClickEvent = true)
        {
            YAxisMetric = metric;
            MenuStateChanged(inClickEvent, true);
        }

        public void SetShowGraphPoints(bool value, bool inClickEvent = true)
        {
            ShowGraphPoints = value;
            MenuStateChanged(inClickEvent, false);
        }

        public void SetShowLowerBoundary(bool value, bool inClickEvent = true)
        {
            ShowLowerBoundary = value;
            MenuStateChanged(inClickEvent, false);
        }

        public void SetShowOptionSensitivity(bool value, bool inClickEvent = true)
        {
            ShowOptionSensitivity = value;
            MenuStateChanged(inClickEvent, false);
        }

        private IEnumerable<OutputPoint> PlottedPoints
        {
            // Keeps only points whose X and Y are both finite under the current metrics, so a NaN
            // or infinite value is never plotted, ranged, hit-tested or exported.
            get { return _beoptCase == null ? Enumerable.Empty<OutputPoint>() : _beoptCase.OutputPoints.Where(p => IsFinite(p.X(XAxisMetric)) && IsFinite(p.Y(YAxisMetric))); }
        }

        private static bool IsFinite(double v)
        {
            return !double.IsNaN(v) && !double.IsInfinity(v);
        }

        /// <summary>
        /// Each axis spans its points with 5% to spare, unless the case holds a fixed scale for it
        /// (Set Scales with autoscale off). Listeners hear of every change of metrics or range.
        /// </summary>
        private void UpdateRanges()
        {
            // Materialized once, so both axes are computed from the same set of points.
            var pts = PlottedPoints.ToList();
            // Snapshot of the old bounds, so listeners are told only about a real change.
            double[] old = { _xMin, _xMax, _yMin, _yMax };
            // A fixed bound is passed only when autoscale is off; otherwise null lets AxisRange
            // pad the data range.
            AxisRange(pts.Select(p => p.X(XAxisMetric)), _beoptCase != null && !_beoptCase.XaxisAutoscale ? _beoptCase.XaxisMin : null, _beoptCase != null && !_beoptCase.XaxisAutoscale ? _beoptCase.XaxisMax : null, out _xMin, out _xMax);
            AxisRange(pts.Select(p => p.Y(YAxisMetric)), _beoptCase != null && !_beoptCase.YaxisAutoscale ? _beoptCase.YaxisMin : null, _beoptCase != null && !_beoptCase.YaxisAutoscale ? _beoptCase.YaxisMax : null, out _yMin, out _yMax);
            // Bounds are compared exactly, so any change at all raises the event.
            if (!old.SequenceEqual(new[] { _xMin, _xMax, _yMin, _yMax }))
                DisplayedValuesChanged?.Invoke(XAxisMetric, YAxisMetric, _xMin, _xMax, _yMin, _yMax);
        }

        private static void AxisRange(IEnumerable<double> values, double? fixedMin, double? fixedMax, out double min, out double max)
        {
            // For values 10 and 30 the pad is 1, giving 9 to 31. For all values at 40 the pad is
            // max(2, 1) = 2, giving 38 to 42. With no values, min 0 and max 1 give -0.05 to 1.05.
            // A fixed bound replaces only its own side; the other side is still padded.
            min = values.DefaultIfEmpty(0).Min();
            max = values.DefaultIfEmpty(1).Max();
            double pad = max > min ? (max - min) * 0.05 : Math.Max(Math.Abs(max) * 0.05, 1);
            min = fixedMin ?? min - pad;
            max = fixedMax ?? max + pad;
        }

        private PointF ToScreen(OutputPoint p)
        {
            // Linear mapping into the plot, with Y flipped because screen Y grows downward. For
            // example, X bounds 0 to 100, Left 70 and Width 400 put x = 25 at 70 + 0.25 * 400 =
            // 170.
            return new PointF((float)(_plot.Left + (p.X(XAxisMetric) - _xMin) / (_xMax - _xMin) * _plot.Width),
                              (float)(_plot.Bottom - (p.Y(YAxisMetric) - _yMin) / (_yMax - _yMin) * _plot.Height));
        }

        private static string AxisTitle(Metric metric)
        {
            OutputCostEnergyMetric m = OutputCostEnergyMetric.GetMetricFromEnum(metric);
            // Falls back to the enum name when no metric object is found for it.
            return m == null ? metric.ToString() : m.DisplayName + " (" + m.Units + ")";
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Any exception while drawing is reported instead of escaping the paint handler;
            // without output, only the background is painted.
            base.OnPaint(e);
            try
            {
                if (_beoptCase == null || !_beoptCase.HasOutput)
                    return;
                // Ranges are recomputed on every paint, so changed output in the case shows up
                // without another InitializeView.
                UpdateRanges();
                DrawChart(e.Graphics, ClientSize);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void DrawChart(Graphics g, Size size)
        {
            // Margins are 70 pixels on the left for Y labels, 25 on top for the Y title, 15 on the
            // right and 45 at the bottom for X labels and title; width and height stay at least 1.
            _plot = new Rectangle(70, 25, Math.Max(size.Width - 85, 1), Math.Max(size.Height - 70, 1));
            g.DrawRectangle(Pens.Black, _plot);
            // Five grid lines per axis at the quarter marks, with the first and last on the frame;
            // bounds 0 to 10 give labels 0, 2.5, 5, 7.5 and 10.
            for (int i = 0; i <= 4; i++)
            {
                float x = _plot.Left + _plot.Width * i / 4f, y = _plot.Bottom - _plot.Height * i / 4f;
                g.DrawLine(Pens.LightGray, x, _plot.Top, x, _plot.Bottom);
                g.DrawLine(Pens.LightGray, _plot.Left, y, _plot.Right, y);
                string xs = (_xMin + (_xMax - _xMin) * i / 4).ToString("0.#"), ys = (_yMin + (_yMax - _yMin) * i / 4).ToString("0.#");
                // X labels are centered under their grid lines; Y labels are right-aligned against
                // the plot and centered on their lines.
                g.DrawString(xs, Font, Brushes.Black, x - g.MeasureString(xs, Font).Width / 2, _plot.Bottom + 2);
                g.DrawString(ys, Font, Brushes.Black, _plot.Left - g.MeasureString(ys, Font).Width - 2, y - Font.Height / 2);
            }
            g.DrawString(AxisTitle(XAxisMetric), Font, Brushes.Black, _plot.Left, _plot.Bottom + Font.Height + 4);
            g.DrawString(AxisTitle(YAxisMetric), Font, Brushes.Black, 2, 4);

            var pts = PlottedPoints.ToList();
            // Clipping keeps lines and points that fall outside a fixed scale inside the frame;
            // ResetClip at the end releases it.
            g.SetClip(_plot);
            OutputPoint refPt = _beoptCase.RefOutputPoint;
            // Sensitivity lines are drawn only when the reference point is itself among the
            // plotted points.
            if (ShowOptionSensitivity && refPt != null && pts.Contains(refPt))
                foreach (OutputPoint p in pts.Where(p => p != refPt))
                    g.DrawLine(Pens.Orange, ToScreen(refPt), ToScreen(p));
            // Optimal points are sorted by X so the line runs left to right; at least two are
            // needed to draw it.
            var optimal = pts.Where(p => p.IsOptimal).OrderBy(p => p.X(XAxisMetric)).Select(ToScreen).ToArray();
            if (ShowLowerBoundary && optimal.Length > 1)
                g.DrawLines(new Pen(Color.Black, 2), optimal);
            // Points are drawn after the lines so they sit on top. Selected points take precedence
            // as large blue dots, then reference or auto-selected points as black dots, so both
            // still show when other points are hidden.
            foreach (OutputPoint p in pts)
            {
                PointF s = ToScreen(p);
                RectangleF r = new RectangleF(s.X - PointRadius, s.Y - PointRadius, 2 * PointRadius, 2 * PointRadius);
                if (p.IsSelected)
                    g.FillEllipse(Brushes.Blue, RectangleF.Inflate(r, 2, 2));
                else if (p.IsRefBldg || p.IsAutoSelected)
                    g.FillEllipse(Brushes.Black, r);
                else if (ShowGraphPoints)
                    g.DrawEllipse(Pens.DimGray, r);
            }
            g.ResetClip();
        }

        /// <summary>
        /// A plain click selects the nearest point within 8 pixels; Ctrl adds it to the selection.
        /// The flags are set as the case's point selector sets them.
        /// </summary>
        private void BEoptEnergySavingsChartControl_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                // Every click is logged, including ones that select nothing.
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if (e.Button != MouseButtons.Left || _beoptCase == null || !_beoptCase.HasOutput)
                    return;
                // Picks the nearest point within 8 pixels; OrderBy is stable, so on a tie the
                // earlier point wins.
                OutputPoint hit = PlottedPoints.Select(p => new { p, d = Distance(ToScreen(p), e.Location) }).Where(x => x.d <= 8).OrderBy(x => x.d).Select(x => x.p).FirstOrDefault();
                if (hit == null)
                    return;
                // Without Ctrl the old selection is cleared first; a Ctrl-click on a point that is
                // already selected leaves it selected.
                if ((ModifierKeys & Keys.Control) == 0)
                    OutputPoint.ClearSelectedOutputPoints(_beoptCase.OutputPoints);
                hit.IsSelected = true;
                // Active and first/second flags are cleared and then rebuilt from the new
                // selection count.
                OutputPoint.ClearActiveOutputPoint(_beoptCase.OutputPoints);
                OutputPoint.ClearFirstAndSecondOutputPoints(_beoptCase.OutputPoints);
                IList<OutputPoint> sel = _beoptCase.SelectedOutputPoints;
                // Two selected points become the first and second points, more than two make the
                // first one active, and a single point sets neither.
                if (sel.Count == 2)
                {
                    sel[0].IsFirstPoint = true;
                    sel[1].IsSecondPoint = true;
                }
                else if (sel.Count > 2)
                    sel[0].IsActive = true;
                // The reference point is auto-selected only when exactly one point is selected and
                // that point is not the reference itself.
                if (_beoptCase.RefOutputPoint != null)
                    _beoptCase.RefOutputPoint.IsAutoSelected = sel.Count == 1 && !_beoptCase.RefOutputPoint.IsSelected;
                ((DefaultChartView)Parent).OnSelectedOutputPointsChanged(this, new SelectedOutputPointsChangedEventArgs { XMetric = XAxisMetric, YMetric = YAxisMetric });
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Straight-line pixel distance between a point's screen position and the mouse location.
        /// </summary>
        private static double Distance(PointF a, Point b)
        {
            return Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));
        }

        /// <summary>
        /// One row per plotted point: its name, X and Y.
        /// </summary>
        private string DataText(string separator)
        {
            // Titles and names go through CsvFormat, numbers use default formatting, and each row
            // ends with CRLF; the separator is a tab for the clipboard and a comma for files.
            StringBuilder sb = new StringBuilder();
            sb.Append("Point Name" + separator + CommonMethods.CsvFormat(AxisTitle(XAxisMetric)) + separator + CommonMethods.CsvFormat(AxisTitle(YAxisMetric)) + "\r\n");
            foreach (OutputPoint p in PlottedPoints)
                sb.Append(CommonMethods.CsvFormat(p.Name) + separator + p.X(XAxisMetric) + separator + p.Y(YAxisMetric) + "\r\n");
            return sb.ToString();
        }

        private void ExportData(bool toClipboard)
        {
            if (_beoptCase == null)
                return;
            try
            {
                if (toClipboard)
                {
                    Clipboard.SetText(DataText("\t"));
                    return;
                }
                // A cancelled dialog returns null, which ends the export quietly.
                string fileName = GetFileName("CSV files (*.csv)|*.csv", out int ext);
                if (string.IsNullOrEmpty(fileName))
                    return;
                using (StreamWriter writer = CommonMethods.NewStreamWriter(CommonMethods.NewFileStream(fileName, FileMode.Create, FileAccess.ReadWrite)))
                    writer.Write(DataText(","));
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception of the reported one.
                ErrorDisplayForm.ShowError(new Exception("Unable to export the data.", ex));
            }
        }

        /// <summary>
        /// Returns the chosen path and the dialog's FilterIndex, which counts from 1, or null and
        /// -1 when the dialog is cancelled.
        /// </summary>
        private string GetFileName(string supportedExts, out int chosenExt)
        {
            SaveFileDialog dialog = new SaveFileDialog { AddExtension = true, Filter = supportedExts, FilterIndex = 0, CheckPathExists = true, Title = "BEopt Export", OverwritePrompt = true };
            chosenExt = dialog.ShowDialog(this) == DialogResult.OK ? dialog.FilterIndex : -1;
            return chosenExt == -1 ? null : dialog.FileName;
        }

        private void ExportImage(bool copy)
        {
            // The initial value only serves the copy path, where no dialog assigns it; the save
            // path always overwrites it.
            int ext = 3;
            string fileName = copy ? null : GetFileName("JPEG files (*.jpg)|*.jpg|PNG files (*.png)|*.png|Bitmap files (*.bmp)|*.bmp|EMF files (*.emf)|*.emf", out ext);
            if (!copy && fileName == null)
                return;
            // The chart is rendered to a bitmap the size of the control, so the child buttons are
            // not part of the image.
            using (Bitmap bmp = new Bitmap(Width, Height))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    if (_beoptCase != null && _beoptCase.HasOutput)
                        DrawChart(g, Size);
                }
                if (copy)
                    Clipboard.SetImage(bmp);
                else
                    bmp.Save(fileName, ext == 1 ? ImageFormat.Jpeg : ext == 2 ? ImageFormat.Png : ext == 4 ? ImageFormat.Emf : ImageFormat.Bmp);
            }
        }

        /// <summary>
        /// Logs the delegate's method name, runs the action, and reports any exception instead of
        /// letting it leave the event handler.
        /// </summary>
        private void Run(Action action)
        {
            try
            {
                UIEventLogger.LogUIEvent(action.Method.Name);
                action();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Public handlers, one per metric, each setting one axis through Run with inClickEvent
        /// left true, so OnMenuStateChanged is raised.
        /// </summary>
        public void AnnualizedCostsToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.AnnualizedCosts)); }
        public void EnergyRelatedCostsNetPresentValueToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.NetPresentValue)); }
        public void EnergyRelatedCostsLifeCycleCostToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.LifeCycleCost)); }
        public void SimplePaybackyrsToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.SimplePayback)); }
        public void PaybackModifiedyrsToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.ModifiedPayback)); }
        public void InternalRateOfReturnToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.InternalRateOfReturn)); }
        public void ModifiedInternalRateOfReturnToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.ModifiedInternalRateOfReturn)); }
        public void LevelizedCostOfEnergykWhToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetYaxis(Metric.LevelizedCostOfEnergySource)); }
        public void SiteEnergyConsumptionMBtuyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SiteEnergyUseAbs)); }
        public void SiteEnergySavingsMBtuyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SiteEnergySavingsAbs)); }
        public void SiteEnergySavingsyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SiteEnergySavingsPercent)); }
        public void SourceEnergyConsumptionMBtuyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SourceEnergyUseAbs)); }
        public void SourceEnergySavingsMBtuyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SourceEnergySavingsAbs)); }
        public void SourceEnergySavingsyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.SourceEnergySavingsPercent)); }
        public void CO2EmissionsLbsyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.CO2UseAbs)); }
        public void CO2SavingsLbsyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.CO2SavingsAbs)); }
        public void CO2SavingsyrToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetXaxis(Metric.CO2SavingsPercent)); }

        /// <summary>
        /// The sender is a check-on-click item (this graph's or the main form's) already toggled.
        /// </summary>
        public void HideGraphPointsToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetShowGraphPoints(!((ToolStripMenuItem)sender).Checked)); }
        /// <summary>
        /// The Hide item is already toggled, so a checked item means the flag is false; the
        /// sensitivity item maps directly.
        /// </summary>
        public void HideLowerBoundaryToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetShowLowerBoundary(!((ToolStripMenuItem)sender).Checked)); }
        public void ShowOptionSensitivitiesToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => SetShowOptionSensitivity(((ToolStripMenuItem)sender).Checked)); }

        public void SetScaleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Run(() =>
            {
                // After OK the ranges are recomputed as an axis change, without raising
                // OnMenuStateChanged.
                if (_beoptCase != null && new XYScalePopup(_beoptCase, _xMin, _xMax, _yMin, _yMax, Font).ShowDialog(this) == DialogResult.OK)
                    MenuStateChanged(false, true);
            });
        }

        public void CopyImageToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => ExportImage(true)); }
        public void CopyToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => ExportImage(false)); }
        public void ExportDataToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => ExportData(false)); }
        public void CopyDataToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => ExportData(true)); }
        /// <summary>
        /// Opens the help page section for the cost/energy graph.
        /// </summary>
        public void HelpToolStripMenuItem_Click(object sender, EventArgs e) { Run(() => CommonMethods.GoToHelp("outputs.html#cost-energy-graph")); }

        private void BtnMaximize_Click(object sender, EventArgs e)
        {
            Run(() =>
            {
                // Only the flag and the icon change here; LayoutView reads the flag when the
                // listener lays the view out again.
                _isMaximized = !_isMaximized;
                btnMaximize.Image = _isMaximized ? Resources.Restore : Resources.Maximize;
                MaximizeStateChangedEvent?.Invoke(sender, e);
            });
        }
    }
}
