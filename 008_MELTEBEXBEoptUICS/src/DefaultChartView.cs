/*
 * Hosts three chart controls in one white panel and keeps them in step. Each chart is given the
 * case at construction, again on Load, and whenever RefreshSubViews runs, and every resize lays
 * all three out against the view's client size. All three maximize buttons lead to one handler,
 * which tracks at most one maximized chart and hides the others. Axis changes on the cost/energy
 * chart are pushed into the options chart, and selection changes from outside go to all three
 * charts before being raised again for listeners.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.UICS.Charts;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// A case's output screen: the cost/energy graph (top left), the end-use graph (bottom left)
    /// and the options graph (right). A maximized graph fills the view and hides the others. It
    /// relays selection changes to all three graphs and raises them for the case's tool strip.
    /// </summary>
    public class DefaultChartView : UserControl
    {
        public delegate void SelectedOutputPointsChangedHandler(object sender, SelectedOutputPointsChangedEventArgs e);
        public delegate void DisplayedValuesChangedHandler(CommonEnums.EnumCostEnergyMetric xMetric, CommonEnums.EnumCostEnergyMetric yMetric, double xMin, double xMax, double yMin, double yMax);
        public delegate void CostEnergyAxisChangedHandler();
        public event SelectedOutputPointsChangedHandler SelectedOutputPointsChanged;
        /// <summary>
        /// The cost/energy graph's metrics or axis ranges changed.
        /// </summary>
        public event DisplayedValuesChangedHandler DisplayedValuesChanged;
        /// <summary>
        /// Raised after the options chart has been told about a change to the cost/energy chart's
        /// axes, so a listener sees both charts already updated.
        /// </summary>
        public event CostEnergyAxisChangedHandler CostEnergyAxisChanged;

        public BEoptEfficiencyCostsChartControl bEoptEfficiencyCostsChartControl1;
        public BEoptEndUseChartControl bEoptEndUseChartControl1;
        public BEoptEnergySavingsChartControl bEoptEnergySavingsChartControl1;

        private readonly BEoptCase _beoptCase;
        /// <summary>
        /// The chart that currently fills the view, or null when all three are shown. It is
        /// compared by reference with the three chart fields.
        /// </summary>
        private Control _maximizedChart;

        public DefaultChartView(BEoptCase aCase, int top, Font parentFont)
        {
            Font = parentFont;
            _beoptCase = aCase;
            BackColor = Color.White;
            bEoptEfficiencyCostsChartControl1 = new BEoptEfficiencyCostsChartControl();
            bEoptEndUseChartControl1 = new BEoptEndUseChartControl();
            bEoptEnergySavingsChartControl1 = new BEoptEnergySavingsChartControl();
            // The three charts share one handler, which finds the clicked chart through the
            // sender's parent.
            bEoptEfficiencyCostsChartControl1.MaximizeStateChangedEvent += Chart_MaximizeStateChanged;
            bEoptEndUseChartControl1.MaximizeStateChangedEvent += Chart_MaximizeStateChanged;
            bEoptEnergySavingsChartControl1.MaximizeStateChangedEvent += Chart_MaximizeStateChanged;
            bEoptEnergySavingsChartControl1.AxisChanged += EnergySavingsChart_AxisChanged;
            // Raises the cost/energy chart's event again with the same arguments; with no
            // subscriber the null-conditional call does nothing.
            bEoptEnergySavingsChartControl1.DisplayedValuesChanged += (x, y, xMin, xMax, yMin, yMax) => DisplayedValuesChanged?.Invoke(x, y, xMin, xMax, yMin, yMax);
            Controls.Add(bEoptEnergySavingsChartControl1);
            Controls.Add(bEoptEndUseChartControl1);
            Controls.Add(bEoptEfficiencyCostsChartControl1);
            Bounds = new Rectangle(0, top, 1000, 700);
            Load += DefaultChartView_Load;
            // Errors during initialization are shown to the user instead of thrown, so
            // construction still completes. The Load handler repeats the same call with the same
            // error handling.
            try
            {
                InitializeSubViews(false);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        public void DefaultChartView_Load(object sender, EventArgs e)
        {
            try
            {
                InitializeSubViews(false);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Hands the case to every graph and lays them out; resetScroll also scrolls the options
        /// graph back to its top.
        /// </summary>
        public void InitializeSubViews(bool resetScroll)
        {
            bEoptEfficiencyCostsChartControl1.InitializeView(_beoptCase);
            bEoptEndUseChartControl1.InitializeView(_beoptCase);
            bEoptEnergySavingsChartControl1.InitializeView(_beoptCase);
            if (resetScroll)
                bEoptEfficiencyCostsChartControl1.ResetScrollbar();
            LayoutSubViews(true, true, true);
        }

        /// <summary>
        /// Rebuilds the graphs after the case's points changed (renamed or removed) and tells the
        /// listeners.
        /// </summary>
        public void RefreshSubViews()
        {
            InitializeSubViews(false);
            // The arguments carry only the cost/energy chart's current axis metrics, and the
            // sender is this view.
            SelectedOutputPointsChanged?.Invoke(this, new SelectedOutputPointsChangedEventArgs { XMetric = bEoptEnergySavingsChartControl1.XAxisMetric, YMetric = bEoptEnergySavingsChartControl1.YAxisMetric });
        }

        /// <summary>
        /// Each flag lays out one chart against the current ClientSize. A chart whose flag is false
        /// keeps its present layout.
        /// </summary>
        public void LayoutSubViews(bool optionsChart, bool endUseChart, bool costEnergyChart)
        {
            if (optionsChart)
                bEoptEfficiencyCostsChartControl1.LayoutView(ClientSize);
            if (endUseChart)
                bEoptEndUseChartControl1.LayoutView(ClientSize);
            if (costEnergyChart)
                bEoptEnergySavingsChartControl1.LayoutView(ClientSize);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            LayoutSubViews(true, true, true);
        }

        /// <summary>
        /// Raised by a graph's maximize button; the button's parent is the graph.
        /// </summary>
        private void Chart_MaximizeStateChanged(object control, EventArgs e)
        {
            Control chart = ((Control)control).Parent;
            // This is a toggle. The maximized chart's own button clears the state, and any other
            // chart's button makes that chart the maximized one.
            _maximizedChart = _maximizedChart == chart ? null : chart;
            // With none maximized, every chart is visible; otherwise only the maximized chart is.
            foreach (Control c in new Control[] { bEoptEfficiencyCostsChartControl1, bEoptEndUseChartControl1, bEoptEnergySavingsChartControl1 })
                c.Visible = _maximizedChart == null || c == _maximizedChart;
            LayoutSubViews(true, true, true);
        }

        private void EnergySavingsChart_AxisChanged()
        {
            var chart = bEoptEnergySavingsChartControl1;
            // Hands the cost/energy chart's metrics and ranges to the options chart, giving each
            // axis's maximum before its minimum, as the call is written.
            bEoptEfficiencyCostsChartControl1.EnergySavingsXaxisMetricChanged(chart.XAxisMetric, chart.YAxisMetric, chart.XAxisMax, chart.XAxisMin, chart.YAxisMax, chart.YAxisMin);
            CostEnergyAxisChanged?.Invoke();
        }

        public void OnSelectedOutputPointsChanged(object sender, SelectedOutputPointsChangedEventArgs e)
        {
            // The three charts are updated before listeners are told, so a listener that reads
            // them sees the new selection.
            bEoptEfficiencyCostsChartControl1.SelectedOutputPointsChanged(sender, e);
            bEoptEndUseChartControl1.SelectedOutputPointsChanged(sender, e);
            bEoptEnergySavingsChartControl1.SelectedOutputPointsChanged(sender, e);
            SelectedOutputPointsChanged?.Invoke(sender, e);
        }
    }
}
