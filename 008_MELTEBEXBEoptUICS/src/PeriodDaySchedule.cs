/*
 * Edits one 12-by-24 grid of time-of-use periods for the rate held by CustomRateEditor. MapValues
 * copies the weekday or weekend schedule, as SetDayType chose, into a private grid. Mouse clicks
 * and drags rewrite cells of that grid, and SaveValues writes a copy back to the rate. Painting
 * and hit-testing share one cell size taken from the control's size, and each change raises
 * ScheduleChanged with the grid itself.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// The weekday or weekend time-of-use schedule of the rate being edited: 12 months by 24 hours,
    /// each cell holding a zero-based period and drawn in that period's colour. Clicking or
    /// dragging over cells gives them the period selected on the parent CustomRateTabControl.
    /// </summary>
    public class PeriodDaySchedule : UserControl
    {
        public delegate void ScheduleChangedDelegate(IList<IList<int>> schedule);
        public event ScheduleChangedDelegate ScheduleChanged;

        private const int LabelWidth = 30;
        private const int HeaderHeight = 15;
        private static readonly string[] Months = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
        private bool _isWeekday;
        private bool _readOnly;
        private IDictionary<int, Color> _colors = new Dictionary<int, Color>();
        /// <summary>
        /// Twelve month rows of 24 zero-based periods, all 0 at first. The rows are changed in
        /// place and never replaced.
        /// </summary>
        private readonly IList<IList<int>> _schedule = Enumerable.Range(0, 12).Select(m => (IList<int>)new List<int>(new int[24])).ToList();

        public PeriodDaySchedule(Font parentFont)
        {
            Font = parentFont;
            DoubleBuffered = true;
        }

        public void SetDayType(bool isWeekday)
        {
            _isWeekday = isWeekday;
        }

        /// <summary>
        /// Colours keyed by one-based period number.
        /// </summary>
        public void SetColors(IDictionary<int, Color> colors)
        {
            _colors = colors;
            Invalidate();
        }

        internal void SetReadOnly()
        {
            _readOnly = true;
        }

        private IList<IList<int>> RateSchedule
        {
            get
            {
                // Always uses the rate's first item. Without a SetDayType call, _isWeekday stays
                // false and the weekend schedule is used.
                var item = CustomRateEditor.utilityRate.Rate.items[0];
                return _isWeekday ? item.energyweekdayschedule : item.energyweekendschedule;
            }
            set
            {
                var item = CustomRateEditor.utilityRate.Rate.items[0];
                if (_isWeekday) item.energyweekdayschedule = value; else item.energyweekendschedule = value;
            }
        }

        /// <summary>
        /// Loads the rate's schedule; a rate without one reads as period 1 all year.
        /// </summary>
        internal void MapValues()
        {
            IList<IList<int>> source = RateSchedule;
            for (int m = 0; m < 12; m++)
                for (int h = 0; h < 24; h++)
                    _schedule[m][h] = source != null && m < source.Count && h < source[m].Count ? source[m][h] : 0;
            Invalidate();
            ScheduleChanged?.Invoke(_schedule);
        }

        internal void SaveValues()
        {
            // Each month is copied, so later edits to the grid do not reach the rate until
            // SaveValues runs again.
            RateSchedule = _schedule.Select(month => (IList<int>)new List<int>(month)).ToList();
        }

        private Size CellSize
        {
            // Uses integer division. A 510-pixel-wide control gives (510 - 30) / 24 = 20-pixel
            // cells, and leftover pixels stay unused. The minimum of 1 keeps SetCellAt from
            // dividing by zero.
            get { return new Size(Math.Max((Width - LabelWidth) / 24, 1), Math.Max((Height - HeaderHeight) / 12, 1)); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Size cell = CellSize;
            for (int h = 0; h < 24; h += 3)
                e.Graphics.DrawString(h.ToString(), Font, Brushes.Black, LabelWidth + h * cell.Width, 0);
            for (int m = 0; m < 12; m++)
            {
                e.Graphics.DrawString(Months[m], Font, Brushes.Black, 0, HeaderHeight + m * cell.Height);
                for (int h = 0; h < 24; h++)
                {
                    Rectangle r = new Rectangle(LabelWidth + h * cell.Width, HeaderHeight + m * cell.Height, cell.Width, cell.Height);
                    Color c;
                    // Stored periods are zero-based but colour keys are one-based, hence the + 1.
                    // A period with no colour is drawn white.
                    using (Brush b = new SolidBrush(_colors.TryGetValue(_schedule[m][h] + 1, out c) ? c : Color.White))
                        e.Graphics.FillRectangle(b, r);
                    e.Graphics.DrawRectangle(Pens.Gray, r);
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            SetCellAt(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (e.Button == MouseButtons.Left)
                SetCellAt(e);
        }

        private void SetCellAt(MouseEventArgs e)
        {
            try
            {
                CustomRateTabControl rateControl = Parent as CustomRateTabControl;
                // Only left-button presses and drags paint, and only when the parent is a
                // CustomRateTabControl, whose SelectedPeriodNum is stored minus one.
                if (_readOnly || e.Button != MouseButtons.Left || rateControl == null)
                    return;
                Size cell = CellSize;
                int h = (e.X - LabelWidth) / cell.Width, m = (e.Y - HeaderHeight) / cell.Height;
                // The edge checks are needed because integer division truncates toward zero. With
                // 20-pixel cells, X = 20 gives (20 - 30) / 20 = 0, hour 0, although the point lies
                // on the month labels. A cell that already holds the period is skipped, so
                // dragging over it causes no repaint or event.
                if (e.X < LabelWidth || e.Y < HeaderHeight || h > 23 || m > 11 || _schedule[m][h] == rateControl.SelectedPeriodNum - 1)
                    return;
                _schedule[m][h] = rateControl.SelectedPeriodNum - 1;
                Invalidate();
                ScheduleChanged?.Invoke(_schedule);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
