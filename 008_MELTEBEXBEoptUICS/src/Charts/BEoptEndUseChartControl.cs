/*
 * Draws a stacked bar chart of the case's current metric with one column per drawn output point,
 * split by end use, fuel type or grouped end use as the case's aggregate setting picks, and adds
 * an optional production line, totals, gray connector lines and a legend; it can also export or
 * copy the picture or a table of the numbers. Each paint runs InitializeChart first to size the
 * plot and legend areas and find the value range and pixel scale, then DrawAxes, DrawBars and
 * DrawLegend, which all read the private fields set there. GetOutputPointValues loads one point's
 * values into _values and _productionValues and extends _legend, so every loop calls it point by
 * point before reading those fields. Menu choices are written onto the case by the Set methods,
 * which repaint and raise OnMenuStateChanged, while UpdateMenus copies the case's settings back
 * into the menus.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.UICS.Properties;
using MELTEBEX.BEopt.ObjLibCS;
using System.Collections.Generic;

namespace MELTEBEX.BEopt.UICS.Charts
{
    public partial class BEoptEndUseChartControl : UserControl
    {
        /// <summary>
        /// Raised by BtnMaximize_Click right after isMaximized and the button image flip;
        /// LayoutView reads the same flag to choose its layout.
        /// </summary>
        public event MaximizeStateChangedEventHandler MaximizeStateChangedEvent;
        /// <summary>
        /// Raised with the current case when a Set method stores a setting from a click, and on
        /// every UpdateMenus call, so other views can mirror the chart's settings.
        /// </summary>
        public delegate void OnMenuStateChangedDelegate(BEoptCase aCase);
        public event OnMenuStateChangedDelegate OnMenuStateChanged;

        /// <summary>
        /// Black pen for axes and tick marks; _grayPen draws the connector lines between bar
        /// segments of neighbouring columns.
        /// </summary>
        private readonly Pen _pen = new Pen(Brushes.Black, 1);
        private readonly Pen _grayPen = new Pen(Brushes.LightGray, 1);

        /// <summary>
        /// Source of the output points, metric and display flags; null until InitializeView, and
        /// painting and the Set methods return early while it is null.
        /// </summary>
        private BEoptCase _beoptCase = null;

        /// <summary>
        /// Off-screen bitmap and its Graphics, used only while ExportImage renders; both are
        /// disposed in its finally block.
        /// </summary>
        private Bitmap _bmpBuffer;
        private Graphics _drawBuffer;

        /// <summary>
        /// Top margin of the plot area and the gap between the plot's right edge and the legend.
        /// </summary>
        private const int _controlBuffer = 35;
        /// <summary>
        /// Inset of the axes from the plot's left and bottom edges; also taken off the plot height
        /// when converting values to pixels.
        /// </summary>
        private const int _chartBuffer = 15;
        /// <summary>
        /// Bar width in pixels, recomputed by CalcColumnWidth on every paint.
        /// </summary>
        private int _columnWidth = 0;

        /// <summary>
        /// Plot and legend areas, rebuilt by InitializeChart on every paint from the control's
        /// current size.
        /// </summary>
        private Rectangle _chartRectangle;
        private Rectangle _legendRectangle;

        /// <summary>
        /// Column count for layout; InitializeChart raises it to two when one point is selected and
        /// the reference point is auto-selected.
        /// </summary>
        private int _numSelectedOutputPoints;

        private const int _majorTickLength = 4;

        /// <summary>
        /// Pixels per value unit, (plot height - _chartBuffer) / (max - min); becomes infinite when
        /// the rounded range is empty.
        /// </summary>
        private double _scaleFactor;
        /// <summary>
        /// Range of stacked sums over all drawn points, rounded outward to multiples of
        /// roundToNearest; both start at zero so the range always contains zero.
        /// </summary>
        private double _maxEndUseValue;
        private double _minEndUseValue;

        /// <summary>
        /// Format for bar labels, totals and exported totals: one decimal place, or none once the
        /// rounded max exceeds 1000.
        /// </summary>
        private string _numberFormat;

        /// <summary>
        /// Values of the point last passed to GetOutputPointValues, keyed by end use or fuel name;
        /// the reference is replaced for each point, not merged.
        /// </summary>
        private Dictionary<string, double> _values;
        private Dictionary<string, double> _productionValues;
        /// <summary>
        /// Legend names in end-use output order; grows as points are loaded and is emptied at the
        /// start of DrawBars so it matches what was drawn.
        /// </summary>
        private List<string> _legend;

        /// <summary>
        /// Range ends are rounded outward to multiples of this; a max of 123.4 becomes 125 and a
        /// min of -7 becomes -10.
        /// </summary>
        const int roundToNearest = 5;

        #region Constructors

        /// <summary>
        /// Errors while building the control are shown through ErrorDisplayForm instead of escaping
        /// the constructor.
        /// </summary>
        public BEoptEndUseChartControl()
        {
            try
            {
                // When the designer creates the control, no menus are built and no events are
                // hooked; only at run time does InitializeComponent run and MouseEnter get wired.
                if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
                {
                    InitializeComponent();

                    this.MouseEnter += BEoptEndUseChartControl_MouseEnter;
                }
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Takes keyboard focus on hover only when its form already holds focus, so hovering never
        /// pulls focus away from another window.
        /// </summary>
        private void BEoptEndUseChartControl_MouseEnter(object sender, EventArgs e)
        {
            if (this.FindForm().ContainsFocus)
                this.Focus();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Toggled by the maximize button; selects which branch LayoutView uses.
        /// </summary>
        bool isMaximized = false;
        /// <summary>
        /// Normal layout: width is 3/7 of the parent and the control fills the lower half. Height
        /// floor(h/2)+1 plus top ceil(h/2)-1 always sum to h, so the bottom edge meets the parent's
        /// bottom; for 800 this gives top 399 and height 401, for 801 top 400 and height 401.
        /// </summary>
        internal void LayoutView(Size parentSize)
        {
            if (!this.isMaximized)
            {
                this.Width = (parentSize.Width * 3 / 7);
                this.Height = (int)(Math.Floor(((double)(parentSize.Height) / 2))) + 1;
                this.Top = (int)Math.Ceiling(((double)(parentSize.Height) / 2)) - 1;
            }
            else
            {
                // Maximized fills the parent and is brought to the front so it covers sibling
                // controls.
                this.Width = parentSize.Width;
                this.Height = parentSize.Height;
                this.Top = 0;
                this.BringToFront();
            }

            this.BorderStyle = BorderStyle.FixedSingle;

            // Repaint needed because the plot and legend areas are derived from the new Width and
            // Height on the next paint.
            this.Invalidate();
        }

        /// <summary>
        /// Handles a change of selected output points from another view: logs it, syncs the menus
        /// (the constant end-use option depends on how many points are selected) and repaints.
        /// </summary>
        internal void SelectedOutputPointsChanged(object control, SelectedOutputPointsChangedEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("control: " + control.ToBEoptString() + ", SelectedOutputPointsChangedEventArgs: " + e.XMetric.ToBEoptString() + ", SelectedOutputPointsChangedEventArgs: " + e.YMetric.ToBEoptString() + ", SelectedOutputPointsChangedEventArgs: " + e.OptionsMetric.ToBEoptString() + ", SelectedOutputPointsChangedEventArgs.UseIncrementalCosts: " + e.UseIncrementalCosts.ToBEoptString());

                UpdateMenus();

                // Exact type check: when the sender is a control of this type, the menus are still
                // synced but no repaint is requested here.
                if (control.GetType() == typeof(BEoptEndUseChartControl))
                    return;

                this.Invalidate();
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Copies the case's display settings into the menu check marks; does nothing before a case
        /// is set.
        /// </summary>
        private void UpdateMenus()
        {
            if (_beoptCase == null)
                return;

            // The constant end-use option is offered only with more than one selected or
            // auto-selected point, the same condition under which GetOutputPointValues removes
            // constant values.
            this.hideConstantEndUsesToolStripMenuItem.Visible = (_beoptCase.NumberOfSelectedAndAutoSelectedOutputPoints > 1);

            // The menu items read "Hide ...", so each check mark is the inverse of the case's
            // matching "show" flag.
            hideConstantEndUsesToolStripMenuItem.Checked = !_beoptCase.EndUseShowConstantEndUses;
            hideDataLabelsToolStripMenuItem.Checked = !_beoptCase.EndUseShowDataLabels;
            hideProductionToolStripMenuItem.Checked = !_beoptCase.EndUseShowProduction;

            // The case's aggregate and metric are mapped to their menu items and handed with their
            // parent menus to Menus.FlipStates.
            Menus.FlipStates(this.aggregateToolStripMenuItem, GetMenuItemFromAggregate(_beoptCase.EndUseAggregate));
            Menus.FlipStates(this.graphTypeToolStripMenuItem, GetMenuItemFromMetric(_beoptCase.EndUseMetric));

            // DrawChart calls UpdateMenus on every paint, so listeners receive this event on each
            // repaint as well.
            if (this.OnMenuStateChanged != null)
                this.OnMenuStateChanged(this._beoptCase);
        }

        /// <summary>
        /// A null case is ignored and the current one kept; otherwise the case is stored, the menus
        /// synced and a repaint queued.
        /// </summary>
        public void InitializeView(BEoptCase beoptCase)
        {
            if (beoptCase == null)
                return;

            _beoptCase = beoptCase;
            UpdateMenus();

            this.Invalidate();
        }

        /// <summary>
        /// The base paint runs first; when there is no case or it has no output the control shows
        /// only its background, and drawing errors are reported instead of thrown.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            try
            {
                if (_beoptCase == null)
                    return;

                if (!_beoptCase.HasOutput)
                    return;

                DrawChart(e.Graphics);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Order matters: InitializeChart sets the areas, range, scale and column width that the
        /// rest read, DrawAxes returns the zero-line row the bars stack from, and DrawBars rebuilds
        /// _legend that DrawLegend then draws.
        /// </summary>
        private void DrawChart(Graphics g)
        {
            // OnPaint and ExportImage always pass a Graphics; only a null argument makes the
            // control create its own.
            if (g == null)
                g = this.CreateGraphics();

            InitializeChart();
            UpdateMenus();

            double xAxisY;

            xAxisY = DrawAxes(g);

            DrawBars(g, xAxisY);

            DrawLegend(g);
        }

        /// <summary>
        /// Recomputes layout and value range from the current case and control size before each
        /// draw.
        /// </summary>
        private void InitializeChart()
        {
            _numSelectedOutputPoints = _beoptCase.NumberOfSelectedOutputPoints;
            // An auto-selected reference point beside exactly one selected point gives two
            // columns; other counts are used as they are.
            if (_beoptCase.RefOutputPoint != null)
                if (_beoptCase.RefOutputPoint.IsAutoSelected)
                    _numSelectedOutputPoints = _numSelectedOutputPoints == 1 ? _numSelectedOutputPoints + 1 : _numSelectedOutputPoints;

            // Example with Left 0, Width 500, Height 350: plot X 52, Y 35, width 500-200-52 = 248,
            // height 280, and legend X = 300 + 35 = 335.
            _legendRectangle = new Rectangle();
            _legendRectangle.Width = 200;
            _chartRectangle = new Rectangle();
            _chartRectangle.X = this.Left + 52;
            _chartRectangle.Y = _controlBuffer;
            _chartRectangle.Width = this.Width - _legendRectangle.Width - _chartRectangle.X;
            _chartRectangle.Height = this.Height - 70;

            // Column width needs the plot width and the column count, so it runs after both are
            // known.
            CalcColumnWidth();

            _legendRectangle.Height = _chartRectangle.Height;
            _legendRectangle.Y = 0;
            _legendRectangle.X = _chartRectangle.Right + _controlBuffer;

            _maxEndUseValue = 0;
            _minEndUseValue = 0;
            // Each drawn point's positive values and negative values are summed separately so the
            // range covers the tallest upward and deepest downward stacks.
            for (int i = 0; i < _beoptCase.OutputPoints.Count; i++)
                if (!SkipPoint(_beoptCase.OutputPoints[i]))
                {
                    // The previous point's dictionaries are emptied before loading the next point.
                    if (_values != null)
                        _values.Clear();

                    if (_productionValues != null)
                        _productionValues.Clear();

                    GetOutputPointValues(_beoptCase.OutputPoints[i]);

                    double posVal = 0;
                    double negVal = 0;

                    // Example values {Heating 30, Lights 50, Credit -7} give posVal 80 and negVal
                    // -7.
                    foreach (double d in _values.Values)
                        if (d > 0)
                            posVal += d;

                    foreach (double d in _values.Values)
                        if (d < 0)
                            negVal += d;

                    if (posVal > _maxEndUseValue)
                        _maxEndUseValue = posVal;

                    if (negVal < _minEndUseValue)
                        _minEndUseValue = negVal;

                    // The production sum alone can also raise the max, so the production line
                    // always fits in the plot.
                    double t = _productionValues.Values.Sum();
                    if (t > _maxEndUseValue)
                        _maxEndUseValue = t;
                }

            // Outward rounding, e.g. max 123.4 → ceil(24.68)*5 = 125 and min -7 → floor(-1.4)*5 =
            // -10.
            _maxEndUseValue = Math.Ceiling(_maxEndUseValue / roundToNearest) * roundToNearest;
            _minEndUseValue = Math.Floor(_minEndUseValue / roundToNearest) * roundToNearest;

            _numberFormat = "{0:0.0}";
            if (_maxEndUseValue > 1000)
                _numberFormat = "{0:0}";

            // With plot height 280, max 125 and min -10, the scale is 265/135 ≈ 1.963 px per unit;
            // when max equals min the division gives infinity, which DrawProductionLine checks
            // for.
            _scaleFactor = ((double)(_chartRectangle.Height - _chartBuffer))
                / (_maxEndUseValue - _minEndUseValue);
        }

        /// <summary>
        /// Fills _values for the case's aggregate and metric, then _productionValues, then adds the
        /// point's names to _legend.
        /// </summary>
        private void GetOutputPointValues(OutputPoint pt)
        {
            switch (_beoptCase.EndUseAggregate)
            {
                case EndUseGraphAggregate.None:
                    this._values = pt.GetEndUses(_beoptCase.EndUseMetric);

                    // Constant values are removed only when hiding is on and at least two points
                    // are compared; with one point every value stays.
                    if (!_beoptCase.EndUseShowConstantEndUses && _beoptCase.NumberOfSelectedAndAutoSelectedOutputPoints > 1)
                        RemoveConstantValues(ref _values);
                    break;
                case EndUseGraphAggregate.ByEndUse:
                    this._values = pt.GetEndUsesByEndUse(_beoptCase.EndUseMetric);

                    if (!_beoptCase.EndUseShowConstantEndUses && _beoptCase.NumberOfSelectedAndAutoSelectedOutputPoints > 1)
                        RemoveConstantEndUseValues(ref _values);
                    break;
                case EndUseGraphAggregate.ByFuelType:
                    this._values = pt.GetEndUsesByFuelType(_beoptCase.EndUseMetric);

                    if (!_beoptCase.EndUseShowConstantEndUses && _beoptCase.NumberOfSelectedAndAutoSelectedOutputPoints > 1)
                        RemoveConstantFuelTypeValues(ref _values);
                    break;
            }

            // Production values come from the point for the same metric regardless of the
            // aggregate setting.
            this._productionValues = pt.GetProductionEndUses(_beoptCase.EndUseMetric);

            BuildLegendList();
        }

        /// <summary>
        /// Adds the current point's non-zero names to _legend, then reorders the whole list by
        /// end-use output order.
        /// </summary>
        private void BuildLegendList()
        {
            // The enumerator is advanced in step with the counter, so each pass reads the next
            // key; names with a zero value or already listed are not added.
            IEnumerator<string> en = _values.Keys.GetEnumerator();
            en.MoveNext();

            if (_legend == null)
                this._legend = new List<string>();
            for (int i = 0; i < _values.Count; i++)
            {
                if (!_legend.Contains(en.Current))
                    if (_values[en.Current] != 0)
                        _legend.Add(en.Current);
                en.MoveNext();
            }

            // Production names join the legend only while production is shown, and only those
            // KeyIsProduction accepts.
            if (_beoptCase.EndUseShowProduction)
            {
                en = _productionValues.Keys.GetEnumerator();
                en.MoveNext();
                for (int i = 0; i < _productionValues.Count; i++)
                {
                    if (KeyIsProduction(en.Current))
                        if (!_legend.Contains(en.Current))
                            if (_productionValues[en.Current] != 0)
                                _legend.Add(en.Current);
                    en.MoveNext();
                }
            }

            // Keeps only names equal to some end use's EndUseOutputName, in OutputOrderNum order;
            // names matching none are dropped. With order Heating 1 and Lights 5, [Lights,
            // Heating] becomes [Heating, Lights].
            List<string> l = new List<string>();
            foreach (EndUse eu in BEoptProject.EndUses.Cast<EndUse>().OrderBy(eu => eu.OutputOrderNum))
                foreach (string li in _legend)
                    if (li == eu.EndUseOutputName)
                    {
                        l.Add(li);
                        break;
                    }
            _legend = l.Distinct().ToList();
        }

        /// <summary>
        /// Keys are collected first and removed afterwards because a Dictionary cannot be changed
        /// while it is enumerated.
        /// </summary>
        private void RemoveConstantValues(ref Dictionary<string, double> values)
        {
            // Remove end uses that do not change among selected output points
            List<string> remove = new List<string>();
            foreach (KeyValuePair<string, double> kvp in values)
                if (_beoptCase.IsEndUseByNoneValueConstant(_beoptCase.EndUseMetric, kvp.Key))
                    remove.Add(kvp.Key);

            foreach (string key in remove)
                values.Remove(key);
        }

        /// <summary>
        /// Same removal, using the case's per end-use test for the grouped-by-end-use values.
        /// </summary>
        private void RemoveConstantEndUseValues(ref Dictionary<string, double> values)
        {
            // Remove end uses that do not change among selected output points
            List<string> remove = new List<string>();
            foreach (KeyValuePair<string, double> kvp in values)
                if (_beoptCase.IsEndUseByEndUseValueConstant(_beoptCase.EndUseMetric, kvp.Key))
                    remove.Add(kvp.Key);

            foreach (string key in remove)
                values.Remove(key);
        }

        /// <summary>
        /// Same removal, using the case's per fuel-type test for the fuel-grouped values.
        /// </summary>
        private void RemoveConstantFuelTypeValues(ref Dictionary<string, double> values)
        {
            // Remove end uses that do not change among selected output points
            List<string> remove = new List<string>();
            foreach (KeyValuePair<string, double> kvp in values)
                if (_beoptCase.IsEndUseByFuelTypeValueConstant(_beoptCase.EndUseMetric, kvp.Key))
                    remove.Add(kvp.Key);

            foreach (string key in remove)
                values.Remove(key);
        }

        /// <summary>
        /// Zero entries are dropped before drawing or exporting so they yield no zero-height
        /// segment, label or connector edge; in the export their rows keep the prefilled 0.
        /// </summary>
        private void RemoveZeroValues()
        {
            List<string> remove = new List<string>();
            foreach (KeyValuePair<string, double> kvp in _values)
                if (kvp.Value == 0)
                    remove.Add(kvp.Key);

            foreach (string key in remove)
                _values.Remove(key);
        }

        /// <summary>
        /// Draws the rotated y-axis title, both axes, output point names, value ticks with labels
        /// and column boundary ticks, and returns the pixel row of the zero line.
        /// </summary>
        private double DrawAxes(Graphics g)
        {
            Point start, end;
            int MovingX;

            // Y axis text
            SizeF size = new SizeF(_chartRectangle.Left, _chartRectangle.Bottom);
            // The origin moves to half the plot's left edge and half its bottom and rotates -90
            // degrees, so the title reads bottom to top centred there; ResetTransform restores
            // normal coordinates for the rest.
            g.TranslateTransform(size.Width / 2, size.Height / 2);
            g.RotateTransform(-90);
            size = g.MeasureString(YAxisTitle(), this.Font);
            g.DrawString(YAxisTitle(), this.Font, Brushes.Black, -(size.Width / 2), -(size.Height / 2));
            g.ResetTransform();

            // Fraction of the range below zero, zero or negative; with min -10 and max 125 it is
            // -10/135 ≈ -0.074.
            double origin = 0;
            if (_maxEndUseValue - _minEndUseValue > 0)
                origin = _minEndUseValue / (_maxEndUseValue - _minEndUseValue);

            Point X_end = new Point(_chartRectangle.Left + _chartBuffer, _chartRectangle.Bottom - _chartBuffer);
            Point Y_end = new Point(X_end.X, _chartRectangle.Top);
            // The zero line rises above the bottom axis point by that fraction of the axis height:
            // 300 - (int)(-0.074 * -265) = 300 - 19 = 281, matching 10 units × 1.963 px.
            Point X_origin = new Point(X_end.X, X_end.Y - (int)(origin * (Y_end.Y - X_end.Y)));
            // The x axis runs to GetMidPointX(n-1), which is the plot's right edge plus
            // _chartBuffer.
            Point endOrigin = new Point(GetMidPointX(_numSelectedOutputPoints - 1), X_origin.Y);

            // Y axis
            g.DrawLine(_pen, X_end, Y_end);
            // X axis
            g.DrawLine(_pen, X_origin, endOrigin);


            // Output point text
            int i = 0;

            // If any drawn point's name is wider than 1.9 column widths, labels are staggered over
            // two lines to avoid overlap.
            bool doubleLabelLine = false;
            if (_beoptCase.OutputPoints.Count > 1)
                for (int j = 0; j < _beoptCase.OutputPoints.Count; j++)
                    if (!SkipPoint(_beoptCase.OutputPoints[j]))
                    {
                        size = g.MeasureString(_beoptCase.OutputPoints[j].Name, this.Font);
                        if (size.Width > _columnWidth * 1.9)
                            doubleLabelLine = true;
                    }
            for (int j = 0; j < _beoptCase.OutputPoints.Count; j++)
                if (!SkipPoint(_beoptCase.OutputPoints[j]))
                {
                    size = g.MeasureString(_beoptCase.OutputPoints[j].Name, this.Font);
                    MovingX = GetCurrentX(i);
                    // Staggering uses j, the index in the full OutputPoints list, not the drawn
                    // index i: even j drops by the text height plus 12 pixels, others sit 10
                    // pixels below the bottom axis point.
                    if (j % 2 == 0 & doubleLabelLine)
                        start = new Point(MovingX - (int)(size.Width / 2), X_end.Y + (int)(size.Height) + 12);
                    else
                        start = new Point(MovingX - (int)(size.Width / 2), X_end.Y + 10);
                    g.DrawString(_beoptCase.OutputPoints[j].Name, this.Font, Brushes.Black, start);
                    i++;
                }

            // Five ticks cover zero to max; extra ticks continue below zero. Max 125 and min -60
            // give tickValue 25, (int)(60/25) = 2 extra, 7 intervals and labels 125 down to -50.
            int ticks = 5;
            double tickValue = _maxEndUseValue / ticks;
            if (_minEndUseValue < 0)
                ticks = ticks + (int)(-_minEndUseValue / tickValue);

            double yValue = _maxEndUseValue;

            // Each tick sits at its value's position on the same scale as the bars, measured from
            // the x axis. yOffset (integer pixels over the axis height) is used only when the range
            // is empty.
            int yOffset = (X_end.Y - Y_end.Y) / ticks;

            for (int j = 0; j < ticks + 1; j++)
            {
                start = new Point(X_origin.X, _maxEndUseValue > _minEndUseValue
                    ? X_origin.Y - (int)(yValue * _scaleFactor)
                    : _chartRectangle.Top + j * yOffset);
                end = new Point(start.X - _majorTickLength, start.Y);
                g.DrawLine(_pen, start, end);

                // Tick labels use the plain "{0}" format rather than _numberFormat, so they show
                // the double as it is, such as "25" or "12.5".
                String text = string.Format("{0}", yValue);
                size = g.MeasureString(text, this.Font);
                g.DrawString(text, this.Font, Brushes.Black, end.X - size.Width, end.Y - (int)(size.Height / 2));

                yValue -= tickValue;
            }

            i = 0;
            // Output point ticks
            for (int j = 0; j < _numSelectedOutputPoints; j++)
            {
                // Column ticks sit at GetMidPointX(i), the right boundary of each column slot,
                // below the zero line.
                MovingX = GetMidPointX(i);
                start = new Point(MovingX, X_origin.Y);
                end = new Point(start.X, X_origin.Y + _majorTickLength);
                g.DrawLine(_pen, start, end);
                i++;
            }

            return X_origin.Y;
        }

        /// <summary>
        /// A point is drawn when it is selected, or when it is a reference building that is
        /// auto-selected; every other point is skipped.
        /// </summary>
        private bool SkipPoint(OutputPoint op)
        {
            if (!op.IsSelected)
            {
                if (!op.IsRefBldg)
                    return true;
                else
                    if (!op.IsAutoSelected)
                        return true;
            }

            return false;
        }

        /// <summary>
        /// Integer division of the usable width by twice the column count, capped at a quarter of
        /// the plot width: width 248 with 2 columns gives 233/4 = 58, with 1 column 116 capped to
        /// 62.
        /// </summary>
        private void CalcColumnWidth()
        {
            _columnWidth = (int)Math.Floor((double)((_chartRectangle.Width - _chartBuffer)
                / (_numSelectedOutputPoints == 0 ? 1 : _numSelectedOutputPoints * 2)));

            if (_columnWidth > _chartRectangle.Width / 4) _columnWidth = _chartRectangle.Width / 4;
        }

        /// <summary>
        /// Right edge of slot i: Left + 15 + Width*(i+1)/n; with Left 52, Width 248 and n 2, i 0
        /// gives 191 and i 1 gives 315. Zero or too small counts are raised so the divisor is never
        /// below i+1.
        /// </summary>
        private int GetMidPointX(int i)
        {
            float a = i + 1;
            float b = _numSelectedOutputPoints;
            if (a <= 0) a = 1;
            if (b == 0 || b < a) b = a;

            return _chartRectangle.Left + _chartBuffer + (int)(_chartRectangle.Width * a / b);
        }

        /// <summary>
        /// Centre of slot i: Left + 15 + Width*(2i+1)/(2n); with Left 52, Width 248 and n 2, i 0
        /// gives 129 and i 1 gives 253. A zero count is replaced by the position.
        /// </summary>
        private int GetCurrentX(int i)
        {
            float position = (1 + i * 2);
            float count = (1 + ((_numSelectedOutputPoints - 1) * 2)) + 1;
            if (position <= 0) position = 1;
            if (count == 0 || count < position) count = position;

            return _chartRectangle.Left + _chartBuffer + (int)(_chartRectangle.Width * position / count);
        }
        /// <summary>
        /// For each drawn point, stacks negative segments downward and positive segments upward
        /// from the zero line, joins them to the previous column and adds the production line and
        /// total.
        /// </summary>
        private void DrawBars(Graphics g, double xAxisY)
        {
            int counter = 0;
            // Overwritten with each segment's end-use brush by DrawBar.
            Brush barBrush = new SolidBrush(Color.Transparent);

            // Per-name edge rows of the previous column, used to draw connector lines to the
            // current column.
            IDictionary<string, int> previousPosYs = new Dictionary<string, int>();
            IDictionary<string, int> previousNegYs = new Dictionary<string, int>();

            // The legend is emptied here so it ends up holding only names met while drawing this
            // pass.
            if (_legend != null)
                _legend.Clear();

            for (int i = 0; i < _beoptCase.OutputPoints.Count; i++)
                if (!SkipPoint(_beoptCase.OutputPoints[i]))
                {
                    // Both totals are read from the point itself, so they do not depend on the
                    // constant-value or zero filtering applied to _values.
                    double prodTotal = _beoptCase.OutputPoints[i].GetEndUseProductionTotal(_beoptCase.EndUseMetric);
                    if (_values != null)
                        _values.Clear();
                    double Y = xAxisY;
                    IDictionary<string, int> posys = new Dictionary<string, int>();
                    IDictionary<string, int> negys = new Dictionary<string, int>();

                    GetOutputPointValues(_beoptCase.OutputPoints[i]);
                    RemoveZeroValues();

                    int X = GetCurrentX(counter);
                    double origTotal = _beoptCase.OutputPoints[i].GetEndUseConsumptionTotal(_beoptCase.EndUseMetric);

                    // The enumerator moves with the foreach, so en.Current equals s; DrawBar reads
                    // the key from it.
                    IEnumerator<string> en = _values.Keys.GetEnumerator();
                    en.MoveNext();
                    // Negative segments go first; a negative height makes DrawBar move Y down the
                    // screen, so each one stacks below the last.
                    foreach (string s in _values.Keys)
                    {
                        if (_values[s] < 0)
                            negys[s] = DrawBar(g, X, ref Y, en, ref barBrush);
                        en.MoveNext();
                    }

                    // Y returns to the zero line so positive segments stack upward from the same
                    // base.
                    Y = xAxisY;
                    en.Reset();
                    en.MoveNext();
                    foreach (string s in _values.Keys)
                    {
                        if (_values[s] >= 0)
                            posys[s] = DrawBar(g, X, ref Y, en, ref barBrush);
                        en.MoveNext();
                    }

                    // Connectors are drawn separately for the negative and positive sides.
                    DrawLinesBetweenBars(g, i, counter, previousNegYs, negys);
                    DrawLinesBetweenBars(g, i, counter, previousPosYs, posys);

                    // Edge rows are copied so the next column connects to this one.
                    previousPosYs.Clear();
                    foreach (string s in posys.Keys)
                        previousPosYs[s] = posys[s];

                    previousNegYs.Clear();
                    foreach (string s in negys.Keys)
                        previousNegYs[s] = negys[s];


                    if (_beoptCase.EndUseShowProduction)
                        DrawProductionLine(g, prodTotal, X);

                    // The total label sits 15 pixels above the top of the positive stack.
                    DrawTotal(g, origTotal, prodTotal, X, (int)Y - _chartBuffer);

                    counter++;
                }
        }

        /// <summary>
        /// Draws gray lines joining the same name's segment edge in the previous column to this
        /// column; skipped for the first point in the list and when either side has no segments.
        /// </summary>
        private void DrawLinesBetweenBars(Graphics g, int i, int counter,
            IDictionary<string, int> prevYs, IDictionary<string, int> currYs)
        {
            if (i > 0 && prevYs.Count > 0 && currYs.Count > 0)
            {
                int origin = _chartRectangle.Bottom - _chartBuffer;
                int prevY = _chartRectangle.Bottom - _chartBuffer;
                int movingX = _chartRectangle.Bottom - _chartBuffer;

                foreach (string s in _legend)
                {
                    if (prevYs.ContainsKey(s))
                        prevY = prevYs[s];

                    if (currYs.ContainsKey(s))
                        movingX = currYs[s];

                    // A line is drawn unless both ends sit on the row Bottom - _chartBuffer.
                    if (prevY != origin || movingX != origin)
                        DrawLine(g, GetCurrentX(counter), movingX, GetCurrentX(counter - 1), prevY);
                }
            }
        }

        /// <summary>
        /// Runs from the left edge of the current bar to the right edge of the previous bar, half a
        /// column from each centre.
        /// </summary>
        private void DrawLine(Graphics g, int MovingX, int Y, int prevMovingX, int prevY)
        {
            g.DrawLine(_grayPen, MovingX - _columnWidth / 2, Y,
                                    prevMovingX + _columnWidth / 2, prevY);
        }

        /// <summary>
        /// Returns 0 and draws nothing while the max is 0. Otherwise height equals value ×
        /// _scaleFactor, e.g. 40 × 1.963 ≈ 78.5 px, and Y moves by that height so the next segment
        /// starts where this one ends.
        /// </summary>
        private int DrawBar(Graphics g, int movingX, ref double Y, IEnumerator<string> e, ref Brush barBrush)
        {
            if (_maxEndUseValue == 0)
                return 0;

            barBrush = CommonMethods.GetEndUseBrush(e.Current);

            double height = (_values[e.Current] / (_maxEndUseValue - _minEndUseValue))
                * (_chartRectangle.Height - _chartBuffer);

            int ret = DrawBar(g, string.Format(_numberFormat, _values[e.Current]), barBrush, movingX - _columnWidth / 2, Y, height);

            Y = Y - height;

            return ret;
        }

        /// <summary>
        /// Returns the segment's outer edge row: the top for positive heights, the bottom for
        /// negative ones.
        /// </summary>
        private int DrawBar(Graphics g, String value, Brush brush, int x, double y, double height)
        {
            int barY;
            int retVal;

            Rectangle r;
            // From y 281 with height 78.5: barY floor(202.5) = 202, drawn height 79, returns 202.
            if (height > 0)
            {
                barY = (int)Math.Floor(y - height);
                r = new Rectangle(x, barY, _columnWidth, (int)Math.Ceiling(height));
                retVal = barY;
            }
            else
            {
                // From y 281 with height -13.7: barY 281, drawn height 14, returns (int)(281 +
                // 13.7) = 294.
                barY = (int)Math.Floor(y);
                r = new Rectangle(x, barY, _columnWidth, (int)Math.Ceiling(-height));
                retVal = (int)(barY - height);
            }

            g.FillRectangle(brush, r);

            SizeF size = g.MeasureString(value, this.Font);
            Point start = new Point((int)(r.X + (r.Width / 2 - size.Width / 2)),
                                (int)(r.Y + (r.Height / 2 - size.Height / 2)));

            // Labels appear only when enabled and the segment is taller than the font, so thin
            // segments stay unlabeled.
            if (_beoptCase.EndUseShowDataLabels && Math.Abs(height) > this.Font.Height)
                g.DrawString(value, this.Font, Brushes.Black, start);

            return retVal;
        }

        private void DrawProductionLine(Graphics g, double value, int x)
        {
            if (double.IsNaN(value) || value == 0 || double.IsInfinity(_scaleFactor))
                return;

            Point start = new Point(x - _columnWidth / 2 - 5, (_chartRectangle.Bottom - _chartBuffer)
                - (int)(value * _scaleFactor));
            Point end = new Point(x + _columnWidth / 2 + 5, (_chartRectangle.Bottom - _chartBuffer)
                - (int)(value * _scaleFactor));

            g.DrawLine(new Pen(Brushes.Black, 2), start, end);
        }

        /// <summary>
        /// With production shown and production 30 of total 80, "( 50.0 )" is drawn at Y and "80.0"
        /// one text height above it; otherwise size stays zero so the total sits at Y. The total is
        /// drawn only when positive.
        /// </summary>
        private void DrawTotal(Graphics g, double total, double prodTotal, int X, int Y)
        {
            SizeF size = new SizeF();

            String totalString = string.Format(_numberFormat, total);
            String prodString = "( " + string.Format(_numberFormat, total - prodTotal) + " )";

            StringFormat format = new StringFormat();
            format.Alignment = StringAlignment.Center;

            if (_beoptCase.EndUseShowProduction && prodTotal > 0)
            {
                size = g.MeasureString(prodString, this.Font);

                g.DrawString(prodString, this.Font, Brushes.Black, new PointF(X, Y), format);
            }

            if (total > 0)
                g.DrawString(totalString, this.Font, Brushes.Black, new PointF(X, Y - size.Height), format);
        }

        /// <summary>
        /// Lays out legend entries from bottom to top, centred vertically on the legend area.
        /// </summary>
        private void DrawLegend(Graphics g)
        {
            if (_legend == null)
                return;

            IEnumerator<string> en = _legend.GetEnumerator();
            en.MoveNext();

            int legendCount = _legend.Count;
            int vertOffset = 20;
            // Row spacing is 20 at most but never less than the font height: height 280 with 10
            // entries gives 20; with 30 entries min(20, 9) = 9 is raised to the font height.
            if (legendCount > 0)
                vertOffset = Math.Max(Math.Min(20, _legendRectangle.Height / legendCount), this.Font.Height);

            // Starts half the stack's height below the middle and moves up, so the first entry is
            // at the bottom.
            int movingY = (_legendRectangle.Top + _legendRectangle.Bottom) / 2 + legendCount * vertOffset / 2;
            int movingX = _legendRectangle.X; ;

            en = _legend.GetEnumerator();
            en.MoveNext();
            for (int i = 0; i < _legend.Count; i++)
            {
                Brush barBrush = CommonMethods.GetEndUseBrush(en.Current);
                // Production names get a 2-pixel strip 4 pixels down, like the production line;
                // other names get a 20×10 swatch.
                Rectangle r = new Rectangle(movingX, KeyIsProduction(en.Current) ? movingY + 4 : movingY,
                    20, KeyIsProduction(en.Current) ? 2 : 10);

                g.FillRectangle(barBrush, r);

                g.DrawString(en.Current, this.Font, Brushes.Black, r.Right + 5, movingY - 2);

                movingY -= vertOffset;

                en.MoveNext();
            }
        }

        private void CopyImage()
        {
            ExportImage(true);
        }

        /// <summary>
        /// Renders the chart off-screen and either saves it to a chosen file or puts it on the
        /// clipboard.
        /// </summary>
        private void ExportImage(Boolean copy = false)
        {
            ImageFormat imageFormat = ImageFormat.Bmp;
            string filename = string.Empty;
            int ext;
            // The dialog's 1-based filter index picks the format: 1 JPEG, 2 PNG, 3 BMP, 4 EMF;
            // copying uses 3 without a dialog.
            if (copy == false)
                filename = GetFileName("JPEG files (*.jpg)|*.jpg|PNG files (*.png)|*.png|Bitmap files (*.bmp)|*.bmp|EMF files (*.emf)|*.emf", out ext);
            else
                ext = 3;

            switch (ext)
            {
                case 1: imageFormat = ImageFormat.Jpeg; break;
                case 2: imageFormat = ImageFormat.Png; break;
                case 3: imageFormat = ImageFormat.Bmp; break;
                case 4: imageFormat = ImageFormat.Emf; break;
            }

            // A cancelled dialog returns a null name and ends the export before anything is drawn.
            if (filename == null && copy == false)
                return;

            try
            {
                // A bitmap of the control's size is cleared to white, the whole chart is redrawn
                // into it and a 1-pixel black border is added as a closed five-point outline.
                _bmpBuffer = new Bitmap(this.Width, this.Height);
                _drawBuffer = Graphics.FromImage((Image)_bmpBuffer);
                _drawBuffer.Clear(Color.White);
                DrawChart(_drawBuffer);
                Point[] pts = new Point[5];
                pts[0] = new Point(0, 0);
                pts[1] = new Point(_bmpBuffer.Width - 1, 0);
                pts[2] = new Point(_bmpBuffer.Width - 1, _bmpBuffer.Height - 1);
                pts[3] = new Point(0, _bmpBuffer.Height - 1);
                pts[4] = new Point(0, 0);
                _drawBuffer.DrawLines(Pens.Black, pts);

                if (copy)
                    Clipboard.SetImage(_bmpBuffer);
                else
                    _bmpBuffer.Save(filename, imageFormat);
            }
            catch (Exception ex)
            {
                if (copy)
                    ErrorDisplayForm.ShowError(new Exception("Unable to copy the image.", ex));
                else
                    ErrorDisplayForm.ShowError(new Exception("Unable to export the image.", ex));
            }
            finally
            {
                // Both buffers are disposed whether or not saving succeeded.
                if (_bmpBuffer != null)
                    _bmpBuffer.Dispose();

                if (_drawBuffer != null)
                    _drawBuffer.Dispose();
            }
        }

        /// <summary>
        /// Case-insensitive substring test: "PV" and "pv array" both count as production.
        /// </summary>
        private bool KeyIsProduction(String s)
        {
            return s.ToUpper().Contains("PV");
        }

        /// <summary>
        /// Builds a table with one row per non-production legend name plus total rows and one
        /// column per drawn point, tab-separated for the clipboard or comma-separated for a file.
        /// </summary>
        private void ExportData(Boolean toClipboard)
        {
            string delimeter = "\t";
            StringBuilder sb = new StringBuilder();
            string filename = null;

            Dictionary<string, int> keyIndex = new Dictionary<string, int>();

            if (!toClipboard)
            {
                int ext;
                filename = GetFileName("CSV files (*.csv)|*.csv", out ext);
                if (string.IsNullOrEmpty(filename))
                    return;

                delimeter = ",";
            }

            // The first line is the y-axis title followed by a blank line.
            sb.Append(CommonMethods.CsvFormat(YAxisTitle()));
            sb.Append("\r\n\r\n");

            // Check if there is any production
            bool hasProductionLine = false;
            // Production rows are added only if some selected or auto-selected point has a
            // positive production total.
            for (int j = 0; j < _beoptCase.OutputPoints.Count; j++)
                if (_beoptCase.OutputPoints[j].IsSelected || _beoptCase.OutputPoints[j].IsAutoSelected)
                    if (_beoptCase.OutputPoints[j].GetEndUseProductionTotal(_beoptCase.EndUseMetric) > 0)
                        hasProductionLine = true;

            // One header row, one per non-production legend name, then Total, PV and Net with
            // production or just Total; 4 end uses plus production gives 1 + 4 + 3 = 8 rows.
            int rows = 1;
            // Number of legend items
            foreach (string item in _legend)
                if (!KeyIsProduction(item))
                    rows++;

            // Number of rows needed (add 3 if there is a production line; add three to accomodate production and net rows)
            if (_beoptCase.EndUseShowProduction && hasProductionLine)
                rows += 3;
            else
                rows++;

            // Number of columns (output rows) needed (add 1 for header row)
            int cols = _numSelectedOutputPoints + 1;
            // Cells hold objects: names and totals as strings, end-use values as doubles.
            object[,] outputStack = new object[rows, cols];

            outputStack[0, 0] = "";

            // Add end use legend names to left column
            IEnumerator<string> en = _legend.GetEnumerator();
            en.MoveNext();
            int counter = 0;
            for (int i = 0; i < _legend.Count; i++)
            {
                // keyIndex maps each name to its row, and every cell of that row starts at 0 so a
                // point lacking that name exports 0.
                if (!KeyIsProduction(en.Current))
                {
                    outputStack[counter + 1, 0] = CommonMethods.CsvFormat(en.Current);
                    keyIndex[en.Current] = counter + 1;
                    for (int j = 1; j < cols; j++)
                        outputStack[counter + 1, j] = 0;
                    counter++;
                }
                en.MoveNext();
            }

            // Put these at the bottom
            if (_beoptCase.EndUseShowProduction && hasProductionLine)
            {
                // Total, PV and Net take the last three rows; without production only Total fills
                // the last row.
                outputStack[rows - 3, 0] = "Total";
                outputStack[rows - 2, 0] = "PV";
                outputStack[rows - 1, 0] = "Net (Total - PV)";
            }
            else
                outputStack[rows - 1, 0] = "Total";

            // Add output point results for end uses along the top and other rows
            counter = 0;
            // Columns are filled left to right in list order, one per qualifying point.
            for (int j = 0; j < _beoptCase.OutputPoints.Count; j++)
                if (_beoptCase.OutputPoints[j].IsSelected || _beoptCase.OutputPoints[j].IsAutoSelected)
                {
                    double prodTotal = _beoptCase.OutputPoints[j].GetEndUseProductionTotal(_beoptCase.EndUseMetric);
                    if (_values != null)
                        _values.Clear();
                    GetOutputPointValues(_beoptCase.OutputPoints[j]);
                    RemoveZeroValues();

                    double origTotal = _beoptCase.OutputPoints[j].GetEndUseConsumptionTotal(_beoptCase.EndUseMetric);

                    outputStack[0, counter + 1] = CommonMethods.CsvFormat(_beoptCase.OutputPoints[j].Name);
                    en = _values.Keys.GetEnumerator();
                    en.MoveNext();
                    for (int i = 0; i < _values.Keys.Count; i++)
                    {
                        // Each non-zero value is written into the row for its name and the column
                        // for this point.
                        outputStack[keyIndex[en.Current], counter + 1] = _values[en.Current];
                        en.MoveNext();
                    }

                    if (_beoptCase.EndUseShowProduction && hasProductionLine)
                    {
                        // Totals are formatted with _numberFormat, and Net is consumption minus
                        // production.
                        outputStack[rows - 3, counter + 1] = string.Format(_numberFormat, origTotal);
                        outputStack[rows - 2, counter + 1] = string.Format(_numberFormat, prodTotal);
                        outputStack[rows - 1, counter + 1] = string.Format(_numberFormat, origTotal - prodTotal);
                    }
                    else
                        outputStack[rows - 1, counter + 1] = string.Format(_numberFormat, origTotal);

                    counter++;
                }

            // String stream
            for (int i = 0; i < rows; i++)
            {
                for (int j = 0; j < cols; j++)
                {
                    sb.Append(outputStack[i, j]);
                    sb.Append(delimeter);
                }
                sb.Append("\r\n");
            }

            try
            {
                if (toClipboard)
                    Clipboard.SetText(sb.ToString());
                else
                {
                    // FileMode.Create replaces an existing file; the save dialog has already asked
                    // before overwriting.
                    StreamWriter outputFile = CommonMethods.NewStreamWriter(
                        CommonMethods.NewFileStream(filename, FileMode.Create, FileAccess.ReadWrite));
                    outputFile.Write(sb.ToString());
                    outputFile.Close();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(new Exception("Unable to export the data.", ex));
            }
        }

        /// <summary>
        /// Stores the data-label flag on the case, updates the inverted check mark and repaints;
        /// callers syncing from elsewhere pass false for inClickEvent so OnMenuStateChanged is not
        /// raised again.
        /// </summary>
        public void SetShowDataLabels(bool value, bool inClickEvent = true)
        {
            if (_beoptCase == null)
                return;

            ToolStripMenuItem item = hideDataLabelsToolStripMenuItem;
            // A null Tag or a Tag of "True" lets the change through; any other Tag leaves the
            // setting unchanged.
            if (item.Tag == null || (item.Tag.ToString() == "True"))
            {
                this._beoptCase.EndUseShowDataLabels = value;
                item.Checked = !_beoptCase.EndUseShowDataLabels;
                this.Invalidate();
                if (inClickEvent && this.OnMenuStateChanged != null)
                    this.OnMenuStateChanged(this._beoptCase);
            }
        }
        /// <summary>
        /// CheckOnClick has already toggled Checked when Click fires, so Checked is the new hide
        /// state and its inverse the show value.
        /// </summary>
        public void HideDataLabelsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetShowDataLabels(!((ToolStripMenuItem)sender).Checked);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Same pattern as SetShowDataLabels, for the production line and production totals.
        /// </summary>
        public void SetShowProduction(bool value, bool inClickEvent = true)
        {
            if (_beoptCase == null)
                return;

            ToolStripMenuItem item = hideProductionToolStripMenuItem;
            if (item.Tag == null || (item.Tag.ToString() == "True"))
            {
                this._beoptCase.EndUseShowProduction = value;
                item.Checked = !_beoptCase.EndUseShowProduction;
                this.Invalidate();
                if (inClickEvent && this.OnMenuStateChanged != null)
                    this.OnMenuStateChanged(this._beoptCase);
            }
        }
        /// <summary>
        /// Checked is already toggled, so its inverse is the new show-production value.
        /// </summary>
        public void HideProductionToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetShowProduction(!((ToolStripMenuItem)sender).Checked);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Same pattern, for removing end uses that stay constant across the compared points.
        /// </summary>
        public void SetShowConstantEndUses(bool value, bool inClickEvent = true)
        {
            if (_beoptCase == null)
                return;

            ToolStripMenuItem item = hideConstantEndUsesToolStripMenuItem;
            if (item.Tag == null || (item.Tag.ToString() == "True"))
            {
                this._beoptCase.EndUseShowConstantEndUses = value;
                item.Checked = !_beoptCase.EndUseShowConstantEndUses;
                this.Invalidate();
                if (inClickEvent && this.OnMenuStateChanged != null)
                    this.OnMenuStateChanged(this._beoptCase);
            }
        }
        /// <summary>
        /// Checked is already toggled, so its inverse is the new show-constant value.
        /// </summary>
        public void HideConstantEndUsesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetShowConstantEndUses(!((ToolStripMenuItem)sender).Checked);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Stores the aggregate on the case, hands its menu item to Menus.FlipStates with the
        /// Aggregate menu and repaints, under the same Tag gate as the other Set methods.
        /// </summary>
        public void SetAggregate(EndUseGraphAggregate aggregate, bool inClickEvent = true)
        {
            if (_beoptCase == null)
                return;

            ToolStripMenuItem item = GetMenuItemFromAggregate(aggregate);
            if (item.Tag == null || (item.Tag.ToString() == "True"))
            {
                this._beoptCase.EndUseAggregate = aggregate;
                Menus.FlipStates(this.aggregateToolStripMenuItem, item);
                this.Invalidate();
                if (inClickEvent && this.OnMenuStateChanged != null)
                    this.OnMenuStateChanged(this._beoptCase);
            }
        }
        /// <summary>
        /// Each aggregate maps to one menu item; an unlisted value falls back to the item for the
        /// case's current aggregate.
        /// </summary>
        private ToolStripMenuItem GetMenuItemFromAggregate(EndUseGraphAggregate aggregate)
        {
            switch (aggregate)
            {
                case EndUseGraphAggregate.ByEndUse: return byEndUseToolStripMenuItem;
                case EndUseGraphAggregate.ByFuelType: return byFuelTypeToolStripMenuItem;
                case EndUseGraphAggregate.None: return noneToolStripMenuItem;
                default: return GetMenuItemFromAggregate(_beoptCase.EndUseAggregate);
            }
        }

        /// <summary>
        /// Each aggregate item passes its own enum value to SetAggregate.
        /// </summary>
        public void NoneToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetAggregate(EndUseGraphAggregate.None);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void ByEndUseToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetAggregate(EndUseGraphAggregate.ByEndUse);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void ByFuelTypeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetAggregate(EndUseGraphAggregate.ByFuelType);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Stores the metric on the case and updates the Graph Type menu, under the same Tag gate
        /// and event rule as the other Set methods.
        /// </summary>
        public void SetMetric(EnumEndUseMetric metric, bool inClickEvent = true)
        {
            if (_beoptCase == null)
                return;

            ToolStripMenuItem item = GetMenuItemFromMetric(metric);
            if (item.Tag == null || (item.Tag.ToString() == "True"))
            {
                this._beoptCase.EndUseMetric = metric;
                Menus.FlipStates(this.graphTypeToolStripMenuItem, item);
                this.Invalidate();
                if (inClickEvent && this.OnMenuStateChanged != null)
                    this.OnMenuStateChanged(this._beoptCase);
            }
        }
        /// <summary>
        /// Each of the 17 metrics maps to one Graph Type item; an unlisted value falls back to the
        /// item for the case's current metric.
        /// </summary>
        private ToolStripMenuItem GetMenuItemFromMetric(EnumEndUseMetric metric)
        {
            switch (metric)
            {
                case EnumEndUseMetric.CO2Emissions: return cO2EmissionsToolStripMenuItem;
                case EnumEndUseMetric.HVACCapacity: return hVACCapacitieskBtuhrToolStripMenuItem;
                case EnumEndUseMetric.Loads: return loadsToolStripMenuItem;
                case EnumEndUseMetric.ComponentLoadsHeating: return componentLoadsHeatingMBtuyrToolStripMenuItem;
                case EnumEndUseMetric.ComponentLoadsCooling: return componentLoadsCoolingMBtuyrToolStripMenuItem;
                case EnumEndUseMetric.DesignLoads: return designLoadsToolStripMenuItem;
                case EnumEndUseMetric.ComponentDesignLoadsHeating: return componentDesignLoadsHeatingMBtuyrToolStripMenuItem;
                case EnumEndUseMetric.ComponentDesignLoadsCooling: return componentDesignLoadsCoolingMBtuyrToolStripMenuItem;
                case EnumEndUseMetric.LoadsNotMet: return loadsNotMetToolStripMenuItem;
                case EnumEndUseMetric.SiteEnergyTotal: return siteEnergyToolStripMenuItem;
                case EnumEndUseMetric.SiteEnergyElectricity: return siteEnergyElectricityToolStripMenuItem;
                case EnumEndUseMetric.SiteEnergyNaturalGas: return siteEnergyNaturalGasToolStripMenuItem;
                case EnumEndUseMetric.SiteEnergyOil: return siteEnergyOilToolStripMenuItem;
                case EnumEndUseMetric.SiteEnergyPropane: return siteEnergyPropaneToolStripMenuItem;
                case EnumEndUseMetric.SourceEnergy: return sourceEnergyToolStripMenuItem;
                case EnumEndUseMetric.UtilityBills: return utilityBillsToolStripMenuItem;
                case EnumEndUseMetric.BatteryHoursOfStorage: return resilienceBatteryHoursToolStripMenuItem;
                default: return GetMenuItemFromMetric(_beoptCase.EndUseMetric);
            }
        }

        /// <summary>
        /// Each Graph Type item passes its own metric to SetMetric, which also repaints.
        /// </summary>
        public void SiteEnergyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SiteEnergyTotal);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void SourceEnergyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SourceEnergy);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void UtilityBillsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.UtilityBills);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void SiteEnergyElectricityToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SiteEnergyElectricity);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void SiteEnergyNaturalGasToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SiteEnergyNaturalGas);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void SiteEnergyOilToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SiteEnergyOil);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void SiteEnergyPropaneToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.SiteEnergyPropane);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void CO2EmissionsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.CO2Emissions);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void HVACCapacitieskBtuhrToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.HVACCapacity);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void LoadsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.Loads);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void ComponentLoadsHeatingMBtuyrToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.ComponentLoadsHeating);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void ComponentLoadsCoolingMBtuyrToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.ComponentLoadsCooling);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        public void DesignLoadsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.DesignLoads);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        public void ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.ComponentDesignLoadsHeating);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        public void ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.ComponentDesignLoadsCooling);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        public void LoadsNotMetToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.LoadsNotMet);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        public void ResilienceBatteryHoursToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                SetMetric(EnumEndUseMetric.BatteryHoursOfStorage);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Display name alone, or "name (units)" when the metric has units.
        /// </summary>
        private String YAxisTitle()
        {
            OutputEndUseMetric m = OutputEndUseMetric.GetMetricFromEnum(_beoptCase.EndUseMetric);

            if (string.IsNullOrEmpty(m.Units))
                return m.DisplayName;
            else
                return m.DisplayName + " (" + m.Units + ")";
        }

        /// <summary>
        /// Export to a comma-separated file chosen in a save dialog.
        /// </summary>
        public void ExportDataToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                ExportData(false);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        /// <summary>
        /// Copy the same table, tab-separated, to the clipboard.
        /// </summary>
        public void CopyDataToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                ExportData(true);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Opens the help topic for the end-use graph.
        /// </summary>
        public void HelpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                CommonMethods.GoToHelp("outputs.html#end-use-graph");
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Shows a save dialog with the given filter; OK returns the path and the 1-based filter
        /// index, cancel returns null and -1.
        /// </summary>
        String GetFileName(string supportedExts, out int chosenExt)
        {
            // Create the Save dialog object
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();

            // Set the add extension option to true.
            saveFileDialog1.AddExtension = true;

            // Set the file extension filter for the dialog
            saveFileDialog1.Filter = supportedExts;

            // Set the filter index to 0.
            saveFileDialog1.FilterIndex = 0;

            // Check for existing folder
            saveFileDialog1.CheckPathExists = true;

            saveFileDialog1.Title = "BEopt Export";
            saveFileDialog1.OverwritePrompt = true;

            if (saveFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                chosenExt = saveFileDialog1.FilterIndex;
                return saveFileDialog1.FileName;
            }
            else    // Canceled
            {
                chosenExt = -1;
                return null;
            }
        }

        /// <summary>
        /// Export the chart image to a file.
        /// </summary>
        public void CopyGraphToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                ExportImage();
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }
        /// <summary>
        /// Copy the chart image to the clipboard.
        /// </summary>
        public void CopyImageToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                CopyImage();
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Flips isMaximized, swaps the button between restore and maximize images and raises
        /// MaximizeStateChangedEvent.
        /// </summary>
        private void BtnMaximize_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                isMaximized = !isMaximized;

                if (this.isMaximized)
                    this.btnMaximize.Image = Resources.Restore;
                else
                    this.btnMaximize.Image = Resources.Maximize;

                this.MaximizeStateChangedEvent.Invoke(sender, e);
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Opens the context menu just below the menu button.
        /// </summary>
        private void BtnMenu_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                contextMenuStrip1.Show(btnMenu, new Point(0, btnMenu.Bounds.Bottom));
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Only logs the opening; the menu is not changed here.
        /// </summary>
        private void ContextMenuStrip1_Opening(object sender, CancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        /// <summary>
        /// Drops the reference to the case when the control is disposed.
        /// </summary>
        private void BEoptEndUseChartControl_Disposed(object sender, EventArgs e)
        {
            this._beoptCase = null;
        }

        #endregion
    }
}
