/*
 * Edits one Incentive object in place through an enable checkbox and one of two input modes: a
 * single value box, or a tier grid with a small step graph. PV incentives of Recurring type also
 * show term and escalation boxes. The constructor pushes the model into the controls with MapData
 * and then fixes enabled state and layout. Text boxes write back on Leave, and grid cells write
 * back through SetIncentiveTier, which records a failure in the _rollback fields instead of
 * throwing. CellEnter and the timer later report that failure. Every model change is followed by
 * MapData and/or UpdateGraph so the controls and graph match _incentive.Tiers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Globalization;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    public partial class SiteControlIncentive : UserControl
    {
        /// <summary>
        /// Column indices into the grid; they must match the order of the four columns added in
        /// InitializeComponent (number, min, value, to-next combo).
        /// </summary>
        private readonly int col_tier_number = 0;
        private readonly int col_tier_min = 1; // Min Savings, Min Capacity
        private readonly int col_tier_value = 2;
        private readonly int col_to_next_tier = 3;
        /// <summary>
        /// Raised by ChkIncentiveType_CheckedChanged after the model's Enabled flag and the control
        /// styling have been updated, passing the edited incentive.
        /// </summary>
        internal delegate void IncentiveCheckedChangedHandler(object sender, Incentive incentive);
        internal event IncentiveCheckedChangedHandler IncentiveCheckedChanged;
        /// <summary>
        /// Every handler writes straight into this object; MapData and UpdateGraph read back from
        /// it.
        /// </summary>
        private readonly Incentive _incentive;
        /// <summary>
        /// When true, all inputs stay disabled and the graph is drawn gray, whatever the checkbox
        /// says (see UpdateControlsForCheckBox and UpdateGraph).
        /// </summary>
        private readonly bool _caseHasOutput;
        /// <summary>
        /// Holds the Graphics from the latest UpdateGraph call: either the Paint event's surface or
        /// one from pbGraph.CreateGraphics.
        /// </summary>
        private Graphics _g;
        /// <summary>
        /// The black 2-pixel pen draws the tier line while enabled. The gray pen draws the borders
        /// and the disabled tier line; its width of 0 makes GDI+ draw the thinnest possible line.
        /// </summary>
        private readonly Pen _blackpen;
        private readonly Pen _graypen;
        /// <summary>
        /// Pending validation failure left by SetIncentiveTier. A non-null _rollbackCell makes
        /// CellEnter start tmrResetFocus, and the tick shows _rollbackMsg once and then clears the
        /// cell.
        /// </summary>
        private string _rollbackMsg;
        private DataGridViewCell _rollbackCell;
        /// <summary>
        /// Created only for PV incentives in SiteControlIncentive_Load; it sits over the min column
        /// header and picks capacity or efficiency as the tier minimum.
        /// </summary>
        private ComboBox comboBoxHeaderCell;

        public SiteControlIncentive(Incentive incentive, bool caseHasOutput, System.Drawing.Font parentFont)
        {
            // Set before InitializeComponent because the designer code copies this.Font into the
            // graph labels; setting it afterwards would leave those labels on the default font.
            this.Font = parentFont;
            InitializeComponent();
            // Setup errors are shown rather than rethrown, so a failure here can leave a partly
            // built control in the parent.
            try
            {
                _incentive = incentive;
                _caseHasOutput = caseHasOutput;
                _blackpen = new System.Drawing.Pen(System.Drawing.Color.Black, 2);
                _graypen = new System.Drawing.Pen(System.Drawing.Color.Gray, 0);

                toolTip1.SetToolTip(this.chkIncentiveType, incentive.TypeTooltip);
                toolTip1.SetToolTip(this.btnAddTier, "Add tier");
                toolTip1.SetToolTip(this.btnRemoveTier, "Remove highest tier");
                toolTip1.SetToolTip(this.chkDefineTiers, "Define the incentive based on tiers rather than a single input.");
                this.chkIncentiveType.Text = incentive.TypeName;
                this.lblSimpleInputUnits.Text = incentive.ValueUnits;
                // The vertical Y-axis label takes the X-axis label's font and shows the
                // incentive's value units, the same text used for the simple-input units and the
                // value column header.
                this.lblGraphYaxis.Font = this.lblGraphXaxis.Font;
                this.lblGraphYaxis.Text = incentive.ValueUnits;

                // Without the recurring panel, the control shrinks by the panel's height (46 in
                // the designer) and the panel is hidden, so no empty gap is left.
                if (!this.CanBeRecurring)
                {
                    this.Height -= this.pnlRecurringIncentive.Height;
                }
                this.pnlRecurringIncentive.Visible = this.CanBeRecurring;

                // Order matters. The grid columns and combo data source must exist before MapData
                // adds rows. MapData must set both checkboxes before the two Update methods read
                // them.
                InitDataGridView(incentive.FuelType, incentive.ValueUnits);
                MapData();
                UpdateControlsForCheckBox();
                UpdateControlsForDefineTiersCheckBox();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Only PV incentives of the Recurring type show term and escalation.
        /// </summary>
        private bool CanBeRecurring
        {
            get
            {
                return _incentive.IsPV && _incentive.Type == CommonEnums.EnumIncentiveType.Recurring;
            }
        }

        /// <summary>
        /// Reports the checkbox's Enabled property, not whether it is checked.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return this.chkIncentiveType.Enabled;
            }
        }

        /// <summary>
        /// Copies the model into every control and rebuilds the grid rows from _incentive.Tiers.
        /// The handlers are detached first so setting Checked or Text here cannot fire
        /// CheckedChanged, which would call MapData again, or Leave. Removing a handler that is not
        /// attached does nothing, so the final reattach always leaves each handler subscribed
        /// exactly once.
        /// </summary>
        private void MapData()
        {
            // Suspend events
            this.txtSimpleInput.Leave -= new System.EventHandler(this.TxtSimpleInput_Leave);
            this.chkIncentiveType.CheckedChanged -= new System.EventHandler(this.ChkIncentiveType_CheckedChanged);
            this.txtIncentiveTerm.Leave -= new System.EventHandler(this.TxtIncentiveTerm_Leave);
            this.txtIncentiveNomEscalation.Leave -= new System.EventHandler(this.TxtIncentiveNomEscalation_Leave);
            this.chkDefineTiers.CheckedChanged -= new System.EventHandler(this.ChkDefineTiers_CheckedChanged);

            // Two different number formatters needed
            NumberFormatInfo nfi_af = new NumberFormatInfo();
            // nfi_af formats the single value with the incentive's own decimal digits. nfi shows
            // escalation with one decimal. Both blank the percent symbol, so "P" output holds only
            // the number, and Trim strips any space the culture's percent pattern leaves behind.
            nfi_af = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone();
            nfi_af.PercentSymbol = string.Empty;
            nfi_af.PercentDecimalDigits = _incentive.NumDecimalDigits;
            nfi_af.NumberDecimalDigits = _incentive.NumDecimalDigits;
            NumberFormatInfo nfi = new NumberFormatInfo();
            nfi = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone();
            nfi.PercentSymbol = string.Empty;
            nfi.PercentDecimalDigits = 1;

            this.txtSimpleInput.Text = _incentive.Value.ToString(_incentive.ValueNumberFormat, nfi_af).Trim();
            this.txtIncentiveTerm.Text = _incentive.Term.ToString().Trim();
            // The "P" format multiplies by 100, so a stored escalation of 0.025 shows as 2.5
            // beside the "%/year" label.
            this.txtIncentiveNomEscalation.Text = _incentive.Escalation.ToString("P", nfi).Trim();
            this.chkIncentiveType.Checked = _incentive.Enabled;
            this.chkDefineTiers.Checked = _incentive.UseTiers;

            // DataGridView
            dgvIncentiveTiers.Rows.Clear();
            // One row per tier in list order; the first column shows tier.Number, which later
            // lookups use to find the tier, rather than the row position.
            foreach (IncentiveTier tier in _incentive.Tiers)
            {
                // Add row
                dgvIncentiveTiers.Rows.Add();
                // Populate cells
                dgvIncentiveTiers.Rows[dgvIncentiveTiers.Rows.Count - 1].Cells[col_tier_number].Value = tier.Number;
                dgvIncentiveTiers.Rows[dgvIncentiveTiers.Rows.Count - 1].Cells[col_tier_min].Value = tier.Min;
                dgvIncentiveTiers.Rows[dgvIncentiveTiers.Rows.Count - 1].Cells[col_tier_value].Value = tier.Value;
                dgvIncentiveTiers.Rows[dgvIncentiveTiers.Rows.Count - 1].Cells[col_to_next_tier].Value = tier.ToNextTier;
            }
            // Check last row
            Int32 i = dgvIncentiveTiers.Rows.Count - 1;
            // The last tier has no next tier, so its to-next cell is locked. The row above is
            // unlocked because it may have been the last row before a tier was added.
            SetCellDisabled(dgvIncentiveTiers.Rows[i].Cells[col_to_next_tier]);
            if (i > 0)
            {
                SetCellEnabled(dgvIncentiveTiers.Rows[i - 1].Cells[col_to_next_tier]);
            }

            // Re-enable events
            this.txtSimpleInput.Leave += new System.EventHandler(this.TxtSimpleInput_Leave);
            this.chkIncentiveType.CheckedChanged += new System.EventHandler(this.ChkIncentiveType_CheckedChanged);
            this.txtIncentiveTerm.Leave += new System.EventHandler(this.TxtIncentiveTerm_Leave);
            this.txtIncentiveNomEscalation.Leave += new System.EventHandler(this.TxtIncentiveNomEscalation_Leave);
            this.chkDefineTiers.CheckedChanged += new System.EventHandler(this.ChkDefineTiers_CheckedChanged);
        }

        /// <summary>
        /// Sets the combo column's data source and value type to the EnumToNextTier values, so its
        /// cells hold enum values that SetIncentiveTier can cast back directly. The widths
        /// 45+135+135+85 = 400 fit inside the grid's 420-pixel width, leaving room for the vertical
        /// scroll bar.
        /// </summary>
        private void InitDataGridView(FuelType fuelType, string ValueUnits)
        {
            // DataGridView
            ((DataGridViewComboBoxColumn)dgvIncentiveTiers.Columns[col_to_next_tier]).DataSource = Enum.GetValues(typeof(CommonEnums.EnumToNextTier));
            ((DataGridViewComboBoxColumn)dgvIncentiveTiers.Columns[col_to_next_tier]).ValueType = typeof(CommonEnums.EnumToNextTier);
            dgvIncentiveTiers.EnableHeadersVisualStyles = false; // Needed to be able to see locked tables
            dgvIncentiveTiers.Columns[col_tier_number].HeaderText = "Tier #";
            dgvIncentiveTiers.Columns[col_tier_number].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            // With no fuel type, the designer texts stay ("Min Savings" and "Electricity Savings
            // (%)"). Otherwise the axis label is the header minus "Min ", e.g. "Min Gas Savings
            // [%]" becomes "Gas Savings [%]".
            if (fuelType != null)
            {
                if (fuelType.Name == "Electricity")
                {
                    dgvIncentiveTiers.Columns[col_tier_min].HeaderText = "Min Elec. Savings [%]";
                }
                else
                {
                    dgvIncentiveTiers.Columns[col_tier_min].HeaderText = "Min Gas Savings [%]";
                }
                this.lblGraphXaxis.Text = dgvIncentiveTiers.Columns[col_tier_min].HeaderText.Replace("Min ", "");
            }
            dgvIncentiveTiers.Columns[col_tier_value].HeaderText = ValueUnits;
            dgvIncentiveTiers.Columns[col_to_next_tier].HeaderText = "To Next Tier";
            dgvIncentiveTiers.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
            dgvIncentiveTiers.Columns[col_tier_number].Width = 45;
            dgvIncentiveTiers.Columns[col_tier_min].Width = 135;
            dgvIncentiveTiers.Columns[col_tier_value].Width = 135;
            dgvIncentiveTiers.Columns[col_to_next_tier].Width = 85;
            // Clears the selection and current cell so no cell starts out highlighted.
            dgvIncentiveTiers.ClearSelection();
            dgvIncentiveTiers.CurrentCell = null;
        }

        /// <summary>
        /// Locks a single cell; its selection colors equal its normal colors, so a selected locked
        /// cell does not look selected.
        /// </summary>
        private void SetCellDisabled(DataGridViewCell cell)
        {
            cell.ReadOnly = true;
            cell.Style.BackColor = SystemColors.ControlLight;
            cell.Style.SelectionBackColor = SystemColors.ControlLight;
            cell.Style.ForeColor = System.Drawing.Color.Gray;
            cell.Style.SelectionForeColor = System.Drawing.Color.Gray;
        }

        /// <summary>
        /// Undoes SetCellDisabled, restoring white/black and the system highlight colors.
        /// </summary>
        private void SetCellEnabled(DataGridViewCell cell)
        {
            cell.ReadOnly = false;
            cell.Style.BackColor = System.Drawing.Color.White;
            cell.Style.SelectionBackColor = SystemColors.Highlight;
            cell.Style.ForeColor = System.Drawing.Color.Black;
            cell.Style.SelectionForeColor = SystemColors.HighlightText;
        }


        /// <summary>
        /// Height and panel position change only when the grid's visibility actually flips,
        /// detected by comparing its current Visible with the checkbox. Repeated calls therefore
        /// never add the offset twice.
        /// </summary>
        private void UpdateControlsForDefineTiersCheckBox()
        {
            bool bTogglingOff = this.dgvIncentiveTiers.Visible && !this.chkDefineTiers.Checked;
            bool bTogglingOn = !this.dgvIncentiveTiers.Visible && this.chkDefineTiers.Checked;

            dgvIncentiveTiers.Visible = chkDefineTiers.Checked;
            btnAddTier.Visible = chkDefineTiers.Checked;
            btnRemoveTier.Visible = chkDefineTiers.Checked;
            pnlGraph.Visible = chkDefineTiers.Checked;
            txtSimpleInput.Visible = !chkDefineTiers.Checked;
            lblSimpleInputUnits.Visible = !chkDefineTiers.Checked;

            // With the designer grid height of 75, turning tiers on grows the control by 75 and
            // moves the recurring panel down by 83 and left to the grid's x of 22.
            if (bTogglingOn)
            {
                // Increase size of control
                this.Height += dgvIncentiveTiers.Height;
                // Move recurring incentive controls
                this.pnlRecurringIncentive.Top += dgvIncentiveTiers.Height + 8;
                this.pnlRecurringIncentive.Left = dgvIncentiveTiers.Left;
            }
            // Turning tiers off reverses the move. Left becomes 242 − 109 = 133, which places the
            // term box (at x 109 inside the panel) at x 242, under the simple input box.
            if (bTogglingOff)
            {
                // Decrease size of control
                this.Height -= dgvIncentiveTiers.Height;
                // Move recurring incentive controls
                this.pnlRecurringIncentive.Top -= dgvIncentiveTiers.Height + 8;
                this.pnlRecurringIncentive.Left = txtSimpleInput.Left - txtIncentiveTerm.Left;
            }
        }

        /// <summary>
        /// Inputs are enabled only when the incentive is checked and the case has no output.
        /// Recoloring walks every data cell, because per-cell styles override the column defaults.
        /// </summary>
        private void UpdateControlsForCheckBox()
        {
            bool bEnable = this.chkIncentiveType.Checked && !_caseHasOutput;
            dgvIncentiveTiers.Enabled = bEnable;
            btnAddTier.Enabled = bEnable;
            btnRemoveTier.Enabled = bEnable;
            pnlGraph.Enabled = bEnable;
            pnlRecurringIncentive.Enabled = bEnable;
            txtSimpleInput.Enabled = bEnable;
            lblSimpleInputUnits.Enabled = bEnable;

            // Cell backcolor properties
            if (bEnable)
            {
                this.pbGraph.BackColor = System.Drawing.Color.White;
                this.dgvIncentiveTiers.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                this.dgvIncentiveTiers.BackgroundColor = SystemColors.ControlLight;
                for (int j = 0; j < dgvIncentiveTiers.Columns.Count; j++)
                {
                    dgvIncentiveTiers.Columns[j].DefaultCellStyle.BackColor = System.Drawing.Color.White;
                    dgvIncentiveTiers.Columns[j].HeaderCell.Style.ForeColor = System.Drawing.Color.Black;
                    // Column 0 (tier number) is skipped here; after either branch its background
                    // is forced to ControlLight so it always reads as a label.
                    if (j > 0)
                    {
                        for (int i = 0; i < dgvIncentiveTiers.Rows.Count; i++)
                        {
                            dgvIncentiveTiers.Rows[i].Cells[j].Style.BackColor = System.Drawing.Color.White;
                            dgvIncentiveTiers.Rows[i].Cells[j].Style.ForeColor = System.Drawing.Color.Black;
                        }
                    }
                }
                // text properties
                this.dgvIncentiveTiers.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                dgvIncentiveTiers.Columns[0].DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                dgvIncentiveTiers.Columns[0].DefaultCellStyle.SelectionForeColor = dgvIncentiveTiers.Columns[0].DefaultCellStyle.ForeColor;
                // last cell
                SetCellDisabled(dgvIncentiveTiers.Rows[dgvIncentiveTiers.Rows.Count - 1].Cells[col_to_next_tier]);
            }
            else
            {
                this.pbGraph.BackColor = System.Drawing.SystemColors.ControlLight;
                this.dgvIncentiveTiers.DefaultCellStyle.BackColor = System.Drawing.SystemColors.ControlLight;
                this.dgvIncentiveTiers.BackgroundColor = SystemColors.ControlLight;
                for (int j = 0; j < dgvIncentiveTiers.Columns.Count; j++)
                {
                    dgvIncentiveTiers.Columns[j].DefaultCellStyle.BackColor = System.Drawing.SystemColors.ControlLight;
                    dgvIncentiveTiers.Columns[j].HeaderCell.Style.ForeColor = System.Drawing.Color.Gray;
                    if (j > 0)
                    {
                        for (int i = 0; i < dgvIncentiveTiers.Rows.Count; i++)
                        {
                            dgvIncentiveTiers.Rows[i].Cells[j].Style.BackColor = System.Drawing.SystemColors.ControlLight;
                            dgvIncentiveTiers.Rows[i].Cells[j].Style.ForeColor = System.Drawing.Color.Gray;
                        }
                    }
                }
                this.dgvIncentiveTiers.DefaultCellStyle.ForeColor = System.Drawing.Color.Gray;
                dgvIncentiveTiers.Columns[0].DefaultCellStyle.ForeColor = System.Drawing.Color.Gray;
                dgvIncentiveTiers.Columns[0].DefaultCellStyle.SelectionForeColor = dgvIncentiveTiers.Columns[0].DefaultCellStyle.ForeColor;
            }
            dgvIncentiveTiers.Columns[0].DefaultCellStyle.BackColor = SystemColors.ControlLight;
            dgvIncentiveTiers.Columns[0].DefaultCellStyle.SelectionBackColor = dgvIncentiveTiers.Columns[0].DefaultCellStyle.BackColor;

            // Update graph
            this.UpdateGraph();
        }

        /// <summary>
        /// Plots each tier as a point (Min, Value) inside pbGraph. Called with the Paint event's
        /// arguments from PbGraph_Paint, and without them after edits.
        /// </summary>
        private void UpdateGraph(PaintEventArgs e = null)
        {
            if (e != null)
            {
                _g = e.Graphics;
            }
            else
            {
                // Outside a Paint event, this draws straight onto the control's surface. Nothing
                // is kept, so every repaint goes back through PbGraph_Paint and draws it all
                // again.
                _g = this.pbGraph.CreateGraphics();
            }
            _g.SmoothingMode = SmoothingMode.HighQuality;

            Pen pen;
            // Pixel positions are clamped between these bounds (1/Width to Width−1 and 1/Height to
            // Height−1), so the line stays inside the one-pixel border.
            float xmax = this.pbGraph.Width - 1;
            float xmin = (float)1.0 / (float)this.pbGraph.Width;
            float ymax = this.pbGraph.Height - 1;
            float ymin = (float)1.0 / (float)this.pbGraph.Height;
            // Clear graph
            if (this.chkIncentiveType.Checked && !_caseHasOutput)
            {
                _g.Clear(System.Drawing.Color.White);
                pen = _blackpen;
            }
            else
            {
                _g.Clear(System.Drawing.SystemColors.ControlLight);
                pen = _graypen;
            }
            // Borders
            _g.DrawLine(_graypen, 0, 0, 0, this.pbGraph.Height - 1);
            _g.DrawLine(_graypen, 0, 0, this.pbGraph.Width - 1, 0);
            _g.DrawLine(_graypen, this.pbGraph.Width - 1, this.pbGraph.Height - 1, 0, this.pbGraph.Height - 1);
            _g.DrawLine(_graypen, this.pbGraph.Width - 1, this.pbGraph.Height - 1, this.pbGraph.Width - 1, 0);

            // Create lists to define graph; scale manually instead of using DrawLines to cut edges off
            IList<PointF> points = new List<PointF>();
            IList<CommonEnums.EnumToNextTier> step = new List<CommonEnums.EnumToNextTier>();
            foreach (IncentiveTier tier in _incentive.Tiers)
            {
                points.Add(new PointF(System.Convert.ToSingle(tier.Min), System.Convert.ToSingle(tier.Value)));
                step.Add(tier.ToNextTier);
            }
            // The Y range runs from 0 to the largest tier value, with a floor of 0.001 so the
            // later division by ymaxVal is never by zero.
            float ymaxVal = (float)0.001;
            // The default X range is 0–100 for percent savings and 0–10 when tiers are minimum PV
            // capacity in kW.
            float xmaxVal = (float)100;
            if (_incentive.TiersMinType == CommonEnums.EnumIncentiveTierMinType.MinPVCapacity)
            {
                xmaxVal = (float)10;
            }
            float maxGraph = xmaxVal;
            foreach (PointF point in points)
            {
                if (point.Y > ymaxVal)
                {
                    ymaxVal = point.Y;
                }
                if (point.X > maxGraph)
                {
                    maxGraph = point.X;
                }
            }
            // If any minimum exceeds the default range, 20% headroom is added. For percent savings
            // with mins 0, 20 and 150, maxGraph becomes 150 × 1.2 = 180, and "180" shows on the
            // axis label.
            if (maxGraph != xmaxVal)
            {
                maxGraph = (float)(maxGraph * 1.2);
            }
            this.lblGraphMaxYVal.Text = ymaxVal.ToString();
            this.lblGraphMaxXVal.Text = maxGraph.ToString();
            for (int x = 0; x < points.Count; x++)
            {
                // Scales to pixels. With the designer width of 166 and maxGraph 100, a min of 50
                // maps to x 83.
                float newX = (points[x].X / maxGraph * this.pbGraph.Width);
                if (newX > xmax)
                {
                    newX = xmax;
                }
                if (newX < xmin)
                {
                    newX = xmin;
                }
                // Y is inverted so larger values sit higher. The tier equal to ymaxVal maps to 0,
                // clamped to 1/57 at the designer height of 57; a value of 0 maps to 57, clamped
                // to 56.
                float newY = ((ymaxVal - points[x].Y) / ymaxVal * this.pbGraph.Height);
                if (newY > ymax)
                {
                    newY = ymax;
                }
                if (newY < ymin)
                {
                    newY = ymin;
                }
                points[x] = new PointF(newX, newY);
            }

            // Graph lines
            if (points[0].X > xmin)
            {
                // A vertical riser from the bottom edge is drawn only when the first tier starts
                // right of the left edge.
                _g.DrawLine(pen, points[0].X, this.pbGraph.Height, points[0].X, points[0].Y);
            }
            // Subtract draws a flat run followed by a vertical jump, a step. Any other setting
            // draws a straight slope between the two tiers.
            for (int i = 1; i < points.Count; i++)
            {
                if (step[i - 1] == CommonEnums.EnumToNextTier.Subtract)
                {
                    _g.DrawLine(pen, points[i - 1].X, points[i - 1].Y, points[i].X, points[i - 1].Y);
                    _g.DrawLine(pen, points[i].X, points[i - 1].Y, points[i].X, points[i].Y);
                }
                else
                {
                    _g.DrawLine(pen, points[i - 1].X, points[i - 1].Y, points[i].X, points[i].Y);
                }
            }
            // The last tier's value continues flat to the right edge.
            _g.DrawLine(pen, points[points.Count - 1].X, points[points.Count - 1].Y, this.pbGraph.Width, points[points.Count - 1].Y);
        }

        /// <summary>
        /// Writes one grid row back into the model tier with the same number. An invalid entry
        /// stores nothing further and sets _rollbackMsg/_rollbackCell, leaving the cell showing the
        /// bad text. Value is stored before Min is checked, so a bad min still keeps a new valid
        /// value.
        /// </summary>
        private void SetIncentiveTier(int RowNum, string comboValue = "")
        {
            Int32 tierNumber = (Int32)dgvIncentiveTiers.Rows[RowNum].Cells[col_tier_number].Value;
            // Value
            float value;
            if (!float.TryParse(this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_value].Value.ToString(), out value))
            {
                _rollbackMsg = "Value must be a number";
                _rollbackCell = this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_value];
                return;
            }
            _incentive.Tier(tierNumber).Value = value;

            // Savings, Capacity
            float min;
            if (!float.TryParse(this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_min].Value.ToString(), out min))
            {
                _rollbackMsg = "Minimum must be a number";
                _rollbackCell = this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_min];
                return;
            }
            if (min < (float)0)
            {
                _rollbackMsg = "Minimum must be greater than or equal to zero";
                _rollbackCell = this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_min];
                return;
            }
            // The first tier has no lower tier (null), so only its non-negative check applies. If
            // the previous tier's min is 20, entering 15 is refused with a message naming 20.
            IncentiveTier lowerTier = _incentive.Tier(tierNumber - 1);
            if (lowerTier != null)
            {
                if (lowerTier.Min > min)
                {
                    _rollbackMsg = "Minimum must be greater than or equal to " + lowerTier.Min.ToString() + " (the previous tier's minimum).";
                    _rollbackCell = this.dgvIncentiveTiers.Rows[RowNum].Cells[this.col_tier_min];
                    return;
                }
            }
            _incentive.Tier(tierNumber).Min = min;

            // step
            if (!string.IsNullOrEmpty(comboValue))
            { // call from combobox data gridview
                if (comboValue == CommonEnums.EnumToNextTier.Subtract.ToString())
                {
                    _incentive.Tier(tierNumber).ToNextTier = CommonEnums.EnumToNextTier.Subtract;
                }
                else
                {
                    _incentive.Tier(tierNumber).ToNextTier = CommonEnums.EnumToNextTier.Scale;
                }
            }
            else
            { //call from add/remove tier
                // With no combo text, the committed cell value, an EnumToNextTier from the
                // column's data source, is cast back.
                _incentive.Tier(tierNumber).ToNextTier = (CommonEnums.EnumToNextTier)dgvIncentiveTiers.Rows[RowNum].Cells[col_to_next_tier].Value;
            }
        }

        /// <summary>
        /// Moves the current cell only when it differs, then BeginEdit(true) opens the editor with
        /// all contents selected. When asked, the grid also scrolls so the row is first on screen.
        /// </summary>
        private void PutCellInEditMode(int RowNum, int ColNum, bool ScrollToCell = false)
        {
            this.dgvIncentiveTiers.ClearSelection();
            if (this.dgvIncentiveTiers.CurrentCell.RowIndex != RowNum || this.dgvIncentiveTiers.CurrentCell.ColumnIndex != ColNum)
            {
                this.dgvIncentiveTiers.CurrentCell = this.dgvIncentiveTiers.Rows[RowNum].Cells[ColNum];
            }
            this.dgvIncentiveTiers.BeginEdit(true);
            if (ScrollToCell)
            {
                this.dgvIncentiveTiers.FirstDisplayedScrollingRowIndex = RowNum;
            }
        }

        #region Event handlers

        /// <summary>
        /// The handler detaches itself so it cannot run again while validating. Percentage
        /// incentives use the percent validator with the current value; others are parsed as a
        /// float. Item2 is written to the model either way.
        /// </summary>
        private void TxtSimpleInput_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                txtSimpleInput.Leave -= TxtSimpleInput_Leave;
                Tuple<bool, float> results;
                if (this._incentive.Type == CommonEnums.EnumIncentiveType.Percentage)
                {
                    results = CommonMethods.ValidatePercentInput(_incentive.Value, this.txtSimpleInput, "Value", true, false, true);
                }
                else
                {
                    results = CommonMethods.ValidateTextInputFloat(this.txtSimpleInput, "Value", true, false);
                }
                _incentive.Value = results.Item2;
                // When Item1 is true, MapData reformats the box from the model and reattaches this
                // handler; otherwise it reattaches itself, so it ends up subscribed once in both
                // cases.
                if (results.Item1) { MapData(); }
                if (!results.Item1) { txtSimpleInput.Leave += TxtSimpleInput_Leave; }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void ChkIncentiveType_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // MapData sets Checked again, but it detaches this handler first, so the call does
                // not recurse.
                _incentive.Enabled = chkIncentiveType.Checked;
                MapData();
                this.UpdateControlsForCheckBox();
                // Listeners are told only after the model, the texts and the enabled styling are
                // all updated.
                IncentiveCheckedChanged(sender, _incentive);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void TxtIncentiveTerm_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // Same pattern as TxtSimpleInput_Leave, with the term parsed as a 16-bit integer.
                txtIncentiveTerm.Leave -= TxtIncentiveTerm_Leave;
                Tuple<bool, Int16> results = CommonMethods.ValidateTextInputShort(txtIncentiveTerm, "Term", false, true);
                _incentive.Term = results.Item2;
                if (results.Item1) { MapData(); }
                if (!results.Item1) { txtIncentiveTerm.Leave += TxtIncentiveTerm_Leave; }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void TxtIncentiveNomEscalation_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // Same pattern, with escalation going through the percent validator against the
                // current model value.
                txtIncentiveNomEscalation.Leave -= TxtIncentiveNomEscalation_Leave;
                Tuple<bool, float> results = CommonMethods.ValidatePercentInput(_incentive.Escalation, this.txtIncentiveNomEscalation, "Escalation", false, false, false);
                _incentive.Escalation = results.Item2;
                if (results.Item1) { MapData(); }
                if (!results.Item1) { txtIncentiveNomEscalation.Leave += TxtIncentiveNomEscalation_Leave; }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void BtnAddTier_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // The new tier copies the last row's tier (found by the number shown in the grid):
                // number plus one, the same min and value, and Subtract. Its min therefore already
                // meets the at-least-previous rule. For example, tier 2 with min 20 and value 500
                // yields tier 3 with min 20 and value 500.
                Int32 i = this.dgvIncentiveTiers.Rows.Count - 1;
                Int32 ti = (Int32)this.dgvIncentiveTiers.Rows[i].Cells[col_tier_number].Value;
                IncentiveTier ct = _incentive.Tier(ti);
                _incentive.Tiers.Add(new IncentiveTier(_incentive, (Int32)(ct.Number + 1), ct.Min, ct.Value, CommonEnums.EnumToNextTier.Subtract));
                // MapData rebuilds the rows, locking the new last to-next cell and unlocking the
                // one above. The min of the new row then opens for editing and scrolls into view.
                MapData();
                UpdateGraph();
                i = this.dgvIncentiveTiers.Rows.Count - 1;
                PutCellInEditMode(i, col_tier_min, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void BtnRemoveTier_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // At least one tier always remains.
                if (this.dgvIncentiveTiers.Rows.Count == 1 ) { return; }
                Int32 i = this.dgvIncentiveTiers.Rows.Count - 1;
                Int32 ti = (Int32)this.dgvIncentiveTiers.Rows[i].Cells[col_tier_number].Value;
                // Removes the highest-numbered tier. The new last tier is reset to Subtract; its
                // to-next cell is locked by MapData because no tier follows.
                _incentive.Tiers.Remove(_incentive.Tier(ti));
                _incentive.Tier(ti - 1).ToNextTier = CommonEnums.EnumToNextTier.Subtract;
                MapData();
                UpdateGraph();
                i = this.dgvIncentiveTiers.Rows.Count - 1;
                PutCellInEditMode(i, col_tier_min, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void DgvIncentiveTiers_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // Clear selection
                dgvIncentiveTiers.ClearSelection();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void ChkDefineTiers_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // MapData runs before the layout update because
                // UpdateControlsForDefineTiersCheckBox reads chkDefineTiers.Checked.
                _incentive.UseTiers = chkDefineTiers.Checked;
                MapData();
                UpdateControlsForDefineTiersCheckBox();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void SiteControlIncentive_Load(object sender, EventArgs e)
        {
            try
            {
                // Only PV incentives get the header combobox for choosing capacity or efficiency
                // minimums.
                if (_incentive.IsPV)
                {
                    // Combobox for first column of data grid view
                    this.comboBoxHeaderCell = new ComboBox()
                    {
                        DropDownStyle = ComboBoxStyle.DropDownList,
                        Visible = true
                    };
                    this.comboBoxHeaderCell.Items.Add("Min PV Capacity [kW]");
                    this.comboBoxHeaderCell.Items.Add("Min Elec. Efficiency Savings [%]");
                    // A Graphics from a 1×1 bitmap is used only to measure text, so the drop-down
                    // list is widened to fit its longest item.
                    System.Drawing.Graphics graph = System.Drawing.Graphics.FromImage(new System.Drawing.Bitmap(1, 1));
                    foreach (string item in this.comboBoxHeaderCell.Items)
                    {
                        int width = (int)(graph.MeasureString(item, this.comboBoxHeaderCell.Font).Width);
                        if (width > this.comboBoxHeaderCell.DropDownWidth)
                        {
                            this.comboBoxHeaderCell.DropDownWidth = width;
                        }
                    }
                    dgvIncentiveTiers.Controls.Add(comboBoxHeaderCell);
                    // Placed at x = tier number column width (45 after InitDataGridView) so it
                    // covers the min column's header exactly.
                    this.comboBoxHeaderCell.Location = new System.Drawing.Point(dgvIncentiveTiers.Columns[col_tier_number].Width, 0); // top left of header cell
                    this.comboBoxHeaderCell.Size = this.dgvIncentiveTiers.Columns[col_tier_min].HeaderCell.Size;
                    this.comboBoxHeaderCell.BackColor = SystemColors.Control;
                    // Resizing is disabled so the header height stays equal to the combobox height
                    // instead of being auto-sized back.
                    dgvIncentiveTiers.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
                    dgvIncentiveTiers.ColumnHeadersHeight = comboBoxHeaderCell.Size.Height; // align header height with combobox
                    // Removing before adding keeps exactly one subscription if Load runs more than
                    // once.
                    this.comboBoxHeaderCell.SelectedIndexChanged -= new System.EventHandler(this.ComboBoxHeaderCell_SelectedIndexChanged);
                    this.comboBoxHeaderCell.SelectedIndexChanged += new System.EventHandler(this.ComboBoxHeaderCell_SelectedIndexChanged);
                    // Setting SelectedIndex fires the handler above, which sets the axis label and
                    // redraws. Any other TiersMinType leaves the combobox with no selection.
                    switch (_incentive.TiersMinType)
                    {
                        case CommonEnums.EnumIncentiveTierMinType.MinPVEfficiency:
                            this.comboBoxHeaderCell.SelectedIndex = 1;
                            break;
                        case CommonEnums.EnumIncentiveTierMinType.MinPVCapacity:
                            this.comboBoxHeaderCell.SelectedIndex = 0;
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void ComboBoxHeaderCell_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // Strips "Min " from the item, e.g. "Min PV Capacity [kW]" becomes "PV Capacity
                // [kW]".
                this.lblGraphXaxis.Text = comboBoxHeaderCell.Text.Replace("Min ", "");
                switch (comboBoxHeaderCell.SelectedIndex)
                {
                    // The chosen index sets TiersMinType, which UpdateGraph uses to pick the
                    // default X range: 10 for capacity, 100 otherwise.
                    case 0:
                        // PV capacity
                        if (_incentive.TiersMinType != CommonEnums.EnumIncentiveTierMinType.MinPVCapacity)
                        {
                            _incentive.TiersMinType = CommonEnums.EnumIncentiveTierMinType.MinPVCapacity;
                        }
                        break;
                    case 1:
                        // PV efficiency
                        if (_incentive.TiersMinType != CommonEnums.EnumIncentiveTierMinType.MinPVEfficiency)
                        {
                            _incentive.TiersMinType = CommonEnums.EnumIncentiveTierMinType.MinPVEfficiency;
                        }
                        break;
                }
                // Focus goes back to the grid so the drop-down does not keep it.
                this.dgvIncentiveTiers.Focus();
                this.UpdateGraph();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void PbGraph_Paint(object sender, PaintEventArgs e)
        {
            // Drawing with the Paint event's Graphics makes the graph survive invalidation and
            // window overlap.
            this.UpdateGraph(e);
        }

        private void DgvIncentiveTiers_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));

                // Set incentive tier
                this.SetIncentiveTier(e.RowIndex, "");

                // Update graph
                this.UpdateGraph();

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// DataGridView reuses its editing controls, so each handler is removed before being added
        /// to keep a single subscription.
        /// </summary>
        private void DgvIncentiveTiers_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                ComboBox cb = e.Control as ComboBox;
                if (cb != null)
                {
                    cb.SelectedIndexChanged -= new EventHandler(this.ComboBox_SelectedIndexChanged);
                    // The combo change is applied at once, rather than waiting for the edit to
                    // end, so the graph updates as soon as an option is picked.
                    cb.SelectedIndexChanged += new EventHandler(this.ComboBox_SelectedIndexChanged);
                }
                TextBox tb = e.Control as TextBox;
                if (tb != null)
                {
                    tb.PreviewKeyDown -= new PreviewKeyDownEventHandler(this.TextBox_PreviewKeyDown);
                    tb.PreviewKeyDown += new PreviewKeyDownEventHandler(this.TextBox_PreviewKeyDown);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Uses the current row because the editing combobox carries no row index of its own.
        /// </summary>
        private void ComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));

                // Set incentive tier
                this.SetIncentiveTier(this.dgvIncentiveTiers.CurrentRow.Index, ((ComboBox)sender).Text);

                // Update graph
                this.UpdateGraph();

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void TextBox_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));

                // Clearing and restoring CurrentCell ends the edit, which commits the value and
                // raises CellEndEdit. The same cell stays current instead of Enter moving to the
                // next row.
                if (e.KeyCode == Keys.Return)
                {
                    DataGridViewCell tmp = this.dgvIncentiveTiers.CurrentCell;
                    this.dgvIncentiveTiers.CurrentCell = null;
                    this.dgvIncentiveTiers.CurrentCell = tmp;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void DgvIncentiveTiers_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // With a failure pending, the message is not shown here. The timer shows it on its
                // first tick, after the grid has finished changing cells.
                if (this._rollbackCell != null)
                {
                    this.tmrResetFocus.Start();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void TmrResetFocus_Tick(object sender, EventArgs e)
        {
            try
            {
                // Stopped first so each failure produces one tick and one message box.
                this.tmrResetFocus.Stop();
                if (this._rollbackCell != null)
                {
                    System.Windows.Forms.MessageBox.Show(_rollbackMsg, "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    // Reselects the rejected cell so the user sees which entry to correct.
                    this._rollbackCell.Selected = true;
                }
                // Clearing the cell stops later CellEnter events from showing the same message
                // again.
                this._rollbackCell = null;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        #endregion

    }
}
