/*
 * Shows a schedule as an editable grid (label, value and a hidden compare column) beside a bar
 * graph painted on panel1. MapValues must run first: it sets the units and tab type and builds 12,
 * 24 or 8760 rows from comma-separated text, and a second call with isCompareValue fills the
 * compare column of those same rows. Grid edits, resizes and Y-axis menu choices all invalidate
 * panel1, and its Paint handler reads the cells back through GetCellValue and NormalizeValues to
 * draw bars, a compare line and axes. ValidateInputs checks the value column against the current
 * units type before GetScheduleText or GetScheduleValues read it out, and copy and paste move cell
 * text through the clipboard.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public partial class ScheduleWizardTabControl : UserControl
    {
        // Types

        public enum TabType
        {
            /// <summary>
            /// Picks the row count in MapValues: Monthly gives 12 rows, Annual gives 8760, and any
            /// other value gives 24.
            /// </summary>
            Hourly = 0,
            Monthly = 1,
            Annual = 2,
        }

        // Instance Data

        private TabType _tabType;
        /// <summary>
        /// Set by each MapValues call; it drives the ValidateInputs rules, the OnOff clamp in
        /// GetCellValue, the graph's y range, and whether the graph menu may open.
        /// </summary>
        private ScheduleUnitsType _scheduleUnitsType;
        /// <summary>
        /// Row count used by every loop in the control; it stays 0 until MapValues has run.
        /// </summary>
        private int _numValues;
        /// <summary>
        /// Set only by SetReadOnly; it blocks keyboard paste and disables the Paste menu item.
        /// </summary>
        private bool _isReadOnly;
        /// <summary>
        /// Tab page that ValidateInputs selects in the caller's TabControl before prompting; -1
        /// means no tab is switched.
        /// </summary>
        private readonly int _tabIndex;
        /// <summary>
        /// When true, CmsPopup_Opening cancels the graph's Y-axis menu.
        /// </summary>
        private readonly bool _disableGraphRightClick = false;

        // Constructor

        public ScheduleWizardTabControl(int tabIndex = -1, string propName = "", bool disableGraphRightClick = false)
        {
            // Must come first, because the lines below use dataGridView1's columns, which
            // InitializeComponent creates.
            InitializeComponent();

            // Double buffering plus ResizeRedraw make the control repaint whole on every resize,
            // which matches the resize-triggered panel1 redraw.
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            this.SetStyle(ControlStyles.ResizeRedraw, true);

            _tabIndex = tabIndex;
            _disableGraphRightClick = disableGraphRightClick;

            // propName is read only here: any non-empty name just renames the value column header
            // to "Values".
            if (!string.IsNullOrEmpty(propName))
            {
                dataGridView1.Columns[1].HeaderText = "Values";
            }
        }

        // Public Methods

        public void MapValues(ScheduleUnitsType sut, TabType tt, string value, bool isCompareValue = false)
        {
            // The last call's units and tab type win, so a compare call should pass the same ones.
            // A compare call writes into rows that must already exist; rows are appended by
            // AddRange and nothing clears the grid first.
            _scheduleUnitsType = sut;
            _tabType = tt;

            if (_tabType == TabType.Monthly) // Special case monthly
            {
                _numValues = 12;

                // Joining 12 nulls gives 11 commas, so an empty string splits into 12 empty
                // entries. Resize pads short input with nulls and cuts long input, so "1,2" gives
                // 1, 2 and ten nulls.
                if (value == string.Empty) { value = string.Join(",", new string[_numValues]); }
                string[] values = value.Split(',');
                if (values.Length != _numValues) { Array.Resize(ref values, _numValues); }

                // Monthly cells keep the raw split text, unlike the hourly and annual branch
                // below, which parses and reformats each value.
                if (!isCompareValue)
                {
                    dataGridView1.Columns[0].HeaderText = "Month";
                    var rowNames = new string[] { "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December" };
                    var rows = new DataGridViewRow[_numValues];
                    for (int i = 0; i <= _numValues - 1; i++)
                    {
                        rows[i] = new DataGridViewRow();
                        DataGridViewTextBoxCell c1 = new DataGridViewTextBoxCell { Value = rowNames[i] };
                        rows[i].Cells.Add(c1);
                        DataGridViewTextBoxCell c2 = new DataGridViewTextBoxCell { Value = values[i] };
                        rows[i].Cells.Add(c2);
                    }
                    dataGridView1.Rows.AddRange(rows);
                }
                else
                {
                    for (int i = 0; i <= _numValues - 1; i++)
                    {
                        dataGridView1.Rows[i].Cells[2].Value = values[i];
                    }
                }
            }
            else
            {
                // A writable copy of the current culture's number format, used to write parsed
                // values back, so the decimal separator follows the user's culture.
                NumberFormatInfo nfi = (NumberFormatInfo)CultureInfo.CurrentCulture.NumberFormat.Clone();

                _numValues = 24;
                if (_tabType == TabType.Annual)
                {
                    _numValues = 8760;
                    nfi.NumberDecimalDigits = 8;
                }

                // Same padding and truncation as the monthly branch, to 24 or 8760 entries.
                if (value == string.Empty) { value = string.Join(",", new string[_numValues]); }
                string[] values = value.Split(',');
                if (values.Length != _numValues) { Array.Resize(ref values, _numValues); }

                if (!isCompareValue)
                {
                    dataGridView1.Columns[0].HeaderText = "Hour";

                    var rows = new DataGridViewRow[_numValues];
                    string[] rowNames;
                    // Hourly rows get clock-range labels, and annual rows are simply numbered 1 to
                    // 8760.
                    if (_numValues == 24)
                    {
                        rowNames = new string[] { "1  (12am-1am)", "2  (1am-2am)", "3  (2am-3am)", "4  (3am-4am)", "5  (4am-5am)", "6  (5am-6am)", "7  (6am-7am)", "8  (7am-8am)", "9  (8am-9am)", "10  (9am-10am)", "11  (10am-11am)", "12  (11am-12pm)", "13  (12pm-1pm)", "14  (1pm-2pm)", "15  (2pm-3pm)", "16  (3pm-4pm)", "17  (4pm-5pm)", "18  (5pm-6pm)", "19  (6pm-7pm)", "20  (7pm-8pm)", "21  (8pm-9pm)", "22  (9pm-10pm)", "23  (10pm-11pm)", "24  (11pm-12am)" };
                    }
                    else
                    {
                        rowNames = new string[_numValues];
                        for (int i = 0; i <= _numValues - 1; i++) { rowNames[i] = (i + 1).ToString(); }
                    }
                    for (int i = 0; i <= _numValues - 1; i++)
                    {
                        rows[i] = new DataGridViewRow();
                        DataGridViewTextBoxCell c1 = new DataGridViewTextBoxCell { Value = rowNames[i] };
                        rows[i].Cells.Add(c1);
                        DataGridViewTextBoxCell c2 = new DataGridViewTextBoxCell();
                        // A failed parse leaves val at 0, so a blank, null or non-numeric entry
                        // shows as "0"; "0.50" shows as "0.5".
                        float.TryParse(values[i], out float val);
                        c2.Value = val.ToString(nfi);
                        rows[i].Cells.Add(c2);
                    }
                    dataGridView1.Rows.AddRange(rows);
                }
                else
                {
                    for (int i = 0; i <= _numValues - 1; i++)
                    {
                        // Compare values get the same parse-and-reformat treatment, written into
                        // column 2 of existing rows.
                        float.TryParse(values[i], out float val);
                        dataGridView1.Rows[i].Cells[2].Value = val.ToString(nfi);
                    }
                }
            }
        }

        public void ComparisonChanged(string comparisonItem)
        {
            // A comparison item starting with "<" hides the compare column; anything else shows
            // it. The visibility guards make each layout shift happen only once per change. If the
            // column is 100 wide, showing it moves the grid's left edge 100 pixels left, widens
            // the grid by 100 and narrows panel1 by 100, and hiding it reverses this.
            if (comparisonItem.StartsWith("<"))
            {
                if (CompareValue.Visible)
                {
                    CompareValue.Visible = false;
                    dataGridView1.Left = dataGridView1.Left + CompareValue.Width;
                    dataGridView1.Width = dataGridView1.Width - CompareValue.Width;
                    panel1.Width = panel1.Width + CompareValue.Width;
                    panel1.Invalidate();
                }
            }
            else
            {
                if (!CompareValue.Visible)
                {
                    CompareValue.HeaderText = "Compare Values";
                    CompareValue.Visible = true;
                    dataGridView1.Left = dataGridView1.Left - CompareValue.Width;
                    dataGridView1.Width = dataGridView1.Width + CompareValue.Width;
                    panel1.Width = panel1.Width - CompareValue.Width;
                    panel1.Invalidate();
                }
            }
        }

        public void SetReadOnly()
        {
            // Only the value column becomes read-only, and only rows that exist now are greyed, so
            // this belongs after MapValues.
            _isReadOnly = true;
            dataGridView1.Columns[1].ReadOnly = true;
            for (int i = 0; i < _numValues; i++) { dataGridView1.Rows[i].Cells[1].Style.ForeColor = SystemColors.GrayText; }
        }

        public string GetScheduleText()
        {
            // Joins the raw value-column text with commas and then drops the trailing comma, so
            // cells "1" and "0.5" give "1,0.5". Every cell must be non-null, which ValidateInputs
            // checks.
            string tmpvals = string.Empty;
            for (int i = 0; i < _numValues; i++) { tmpvals = tmpvals + dataGridView1.Rows[i].Cells[1].Value.ToString() + ","; }
            return tmpvals.Substring(0, tmpvals.Length - 1);
        }

        public IList<double> GetScheduleValues()
        {
            // Goes through GetCellValue, so blank or non-numeric cells become 0, and under OnOff
            // anything other than exactly 1 becomes 0; each float is widened to double.
            IList<double> rtnVal = new List<double>();
            for (int row = 0; row < _numValues; row++) { rtnVal.Add(GetCellValue(1, row)); }
            return rtnVal;
        }

        public bool ValidateInputs(bool promptUser, TabControl tc = null)
        {
            // Rows are checked in order and the first failing row returns false at once. With
            // promptUser, that row's tab is selected, the cell is selected, made current and
            // scrolled to the top, the error is shown, and then editing starts. The checks, in
            // order: empty; non-numeric (except OnOff); negative (except OnOff and Battery); OnOff
            // must be 0 or 1; VSHPPowerRatio must lie in 0 to 1; Battery must lie in -1 to 1.
            for (int i = 0; i < _numValues; i++)
            {
                if ((dataGridView1.Rows[i].Cells[1].Value) == null || string.IsNullOrEmpty(dataGridView1.Rows[i].Cells[1].Value.ToString()))
                {
                    if (promptUser)
                    {
                        // Switching the caller's tab first makes the offending cell visible behind
                        // the message box.
                        if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                        dataGridView1.ClearSelection();
                        dataGridView1.Rows[i].Cells[1].Selected = true;
                        dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                        dataGridView1.FirstDisplayedScrollingRowIndex = i;
                        MessageBox.Show("You must enter a value for every row.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // Passing true selects the cell's whole text, so the user can type over
                        // it.
                        dataGridView1.BeginEdit(true);
                    }
                    return false;
                }

                // Under OnOff a non-number passes here with val 0 and is then caught by the OnOff
                // check below, with the 0-or-1 message.
                bool isNumberic = float.TryParse(dataGridView1.Rows[i].Cells[1].Value.ToString(), out float val);
                if (!isNumberic && _scheduleUnitsType != ScheduleUnitsType.OnOff)
                {
                    if (promptUser)
                    {
                        if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                        dataGridView1.ClearSelection();
                        dataGridView1.Rows[i].Cells[1].Selected = true;
                        dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                        dataGridView1.FirstDisplayedScrollingRowIndex = i;
                        MessageBox.Show("Value must be a number.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        dataGridView1.BeginEdit(true);
                    }
                    return false;
                }
                // Battery is exempt here because its own range check below allows values down to
                // -1; for example -0.5 passes both checks.
                if (val < 0 && _scheduleUnitsType != ScheduleUnitsType.OnOff && _scheduleUnitsType != ScheduleUnitsType.Battery)
                {
                    if (promptUser)
                    {
                        if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                        dataGridView1.ClearSelection();
                        dataGridView1.Rows[i].Cells[1].Selected = true;
                        dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                        dataGridView1.FirstDisplayedScrollingRowIndex = i;
                        MessageBox.Show("Value must be positive.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        dataGridView1.BeginEdit(true);
                    }
                    return false;
                }
                if (_scheduleUnitsType == ScheduleUnitsType.OnOff)
                {
                    if ((val != 0 && val != 1) || !isNumberic)
                    {
                        if (promptUser)
                        {
                            if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                            dataGridView1.ClearSelection();
                            dataGridView1.Rows[i].Cells[1].Selected = true;
                            dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                            dataGridView1.FirstDisplayedScrollingRowIndex = i;
                            MessageBox.Show("Value must be 0 or 1.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            dataGridView1.BeginEdit(true);
                        }
                        return false;
                    }
                }
                // 1.5 fails here even though it passed the positive check above.
                if (_scheduleUnitsType == ScheduleUnitsType.VSHPPowerRatio)
                {
                    if ((val < 0 || val > 1) || !isNumberic)
                    {
                        if (promptUser)
                        {
                            if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                            dataGridView1.ClearSelection();
                            dataGridView1.Rows[i].Cells[1].Selected = true;
                            dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                            dataGridView1.FirstDisplayedScrollingRowIndex = i;
                            MessageBox.Show("Value must be between 0 and 1.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            dataGridView1.BeginEdit(true);
                        }
                        return false;
                    }
                }
                if (_scheduleUnitsType == ScheduleUnitsType.Battery)
                {
                    if ((val < -1 || val > 1) || !isNumberic)
                    {
                        if (promptUser)
                        {
                            if (tc != null && _tabIndex != -1) { tc.SelectedIndex = _tabIndex; }
                            dataGridView1.ClearSelection();
                            dataGridView1.Rows[i].Cells[1].Selected = true;
                            dataGridView1.CurrentCell = dataGridView1.Rows[i].Cells[1];
                            dataGridView1.FirstDisplayedScrollingRowIndex = i;
                            MessageBox.Show("Value must be between -1 and 1.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            dataGridView1.BeginEdit(true);
                        }
                        return false;
                    }
                }
            }
            return true;
        }

        private void Form1_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // Bound to both the grid's and the control's KeyUp. Shift+Insert and Ctrl+V paste
                // unless read-only; copy has no key binding here. Any exception is routed to
                // ErrorDisplayForm.
                if (!_isReadOnly && ((e.Shift && e.KeyCode == Keys.Insert) || (e.Control && e.KeyCode == Keys.V))) { PasteData(); }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void CopyData()
        {
            // The clipboard is cleared before the early returns, so copying with the grid
            // unfocused or the label column current leaves it empty.
            Clipboard.Clear();
            if (!dataGridView1.ContainsFocus) { return; }
            if (dataGridView1.CurrentCell.ColumnIndex == 0) { return; }
            // Sorting by row, then column, lets the loop below rebuild the selection's layout.
            var orderedCells = dataGridView1.SelectedCells.Cast<DataGridViewCell>().OrderBy(c => c.RowIndex).ThenBy(c => c.ColumnIndex);

            string s = string.Empty;
            int currentRow = -1;
            int currentCol = -1;
            foreach (var cell in orderedCells.Cast<DataGridViewTextBoxCell>())
            {
                string value = string.Empty;
                if (cell.Value != null) { value = cell.Value.ToString(); }
                // A cell on the same row as the previous one gets a tab, and any other cell starts
                // a new line. Selecting values 1,2 on one row and 3,4 on the next builds
                // "\n1\t2\n3\t4".
                if (currentCol != cell.ColumnIndex && currentRow == cell.RowIndex) { s = s + "\t" + value; }
                else { s = s + "\n" + value; }
                currentCol = cell.ColumnIndex;
                currentRow = cell.RowIndex;
            }
            // Substring drops the leading newline. A single cell "5" gives "\n5" and copies "5",
            // while a single empty cell gives "\n", which is too short, so nothing is set.
            if (!string.IsNullOrEmpty(s) && s.Length > 1) { Clipboard.SetText(s.Substring(1, s.Length - 1)); }
        }

        private void PasteData()
        {
            char[] seps = new char[] { '\r', '\n', '\t' };
            // Splitting on CR, LF and tab with empties removed flattens pasted rows and columns
            // into one list of values.
            string[] vals = ((string)Clipboard.GetDataObject().GetData(DataFormats.Text)).Split(seps, StringSplitOptions.RemoveEmptyEntries);

            // With fewer values than selected cells the list repeats cyclically, so values a and b
            // pasted over 5 cells become a, b, a, b, a.
            if (vals.Count() < dataGridView1.SelectedCells.Count)
            {
                int oldCount = vals.Count();
                Array.Resize(ref vals, dataGridView1.SelectedCells.Count);
                for (int i = oldCount; i < dataGridView1.SelectedCells.Count; i++) { vals[i] = vals[i % oldCount]; }
            }

            // Finds the lowest selected row index; the starting value, the last row, is kept if
            // nothing lower is selected.
            int row = _numValues - 1;
            foreach (DataGridViewTextBoxCell c in dataGridView1.SelectedCells) { if (c.RowIndex < row) { row = c.RowIndex; } }

            for (int i = 0; i < vals.Length; i++)
            {
                // Values always go down the value column from that row, whichever column was
                // selected, and any that pass the last row are dropped. Each write raises
                // CellValueChanged, which repaints the graph.
                if (row + i < _numValues) { dataGridView1.Rows[row + i].Cells[1].Value = vals[i]; }
            }
        }

        private float GetCellValue(int col, int row)
        {
            // A null cell or unparsable text reads as 0. Under OnOff only exactly 1 is returned,
            // so 0.5 reads as 0.
            if (dataGridView1.Rows[row].Cells[col].Value == null) { return 0; }

            if (float.TryParse(dataGridView1.Rows[row].Cells[col].Value.ToString(), out float val))
            {
                if (_scheduleUnitsType != ScheduleUnitsType.OnOff ||
                    (_scheduleUnitsType == ScheduleUnitsType.OnOff && val == 1))
                {
                    return val;
                }
            }
            return 0;
        }

        private float[] NormalizeValues(float[] vals)
        {
            // Picks a divisor from the Y-axis menu: average, then sum, then peak; Entered Values,
            // or no checked item, keeps 1. For [1, 3], sum gives [0.25, 0.75], average gives [0.5,
            // 1.5] and peak gives [0.33, 1].
            float[] rvals = new float[0];
            float normalizer = 1;
            if (enteredValuesToolStripMenuItem.Checked) { normalizer = 1; }
            if (averageTo10ToolStripMenuItem.Checked) { normalizer = vals.Average(); }
            else if (sumTo1ToolStripMenuItem.Checked) { normalizer = vals.Sum(); }
            else if (peakIs10ToolStripMenuItem.Checked) { normalizer = vals.Max(); }


            // A zero divisor, such as for all-zero values, is replaced by 1 so the values pass
            // through unchanged.
            if (normalizer == 0) { normalizer = 1; }
            Array.Resize(ref rvals, vals.Count());
            // Loops over _numValues, so the input must hold exactly that many entries.
            for (int i = 0; i < _numValues; i++) { rvals[i] = vals[i] / normalizer; }

            return rvals;
        }

        private void Panel1_Paint(object sender, PaintEventArgs e)
        {
            // Added double-buffering to fix flicker
            DisplayBuffer.CreateGraphics(panel1.ClientRectangle);
            // Draws into DisplayBuffer's BufferGraphics and copies the result to e.Graphics only
            // at the end.
            DisplayBuffer.BufferGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

            // Labels show three significant digits. Four separations give five y labels at 0, 25,
            // 50, 75 and 100 percent of the range; OnOff uses one, giving just 0 and 1.
            string yAxisFormat = "{0:G3}";
            int ySeparations = 4;
            if (_scheduleUnitsType == ScheduleUnitsType.OnOff)
            {
                ySeparations = 1;
            }
            float[] vals = new float[_numValues];
            float[] compareVals = new float[_numValues];
            for (int i = 0; i < _numValues; i++)
            {
                vals[i] = GetCellValue(1, i);
                compareVals[i] = GetCellValue(2, i);
            }
            vals = NormalizeValues(vals);
            compareVals = NormalizeValues(compareVals);

            // Starting max at 0 keeps zero in range, and if no value is positive the max becomes 1
            // so the scale never divides by zero.
            var maxValue = 0f;
            var minValue = 0f;
            for (int i = 0; i < _numValues; i++)
            {
                if (vals[i] > maxValue) { maxValue = vals[i]; }
                if (compareVals[i] > maxValue) { maxValue = compareVals[i]; }
            }
            if (maxValue == 0) { maxValue = 1; }
            // Temperature rounds the max up and the min down to multiples of 10, with the min
            // taken from the entered values only. Values of 62 to 78 give 60 to 80. If all are 70,
            // both round to 70, so the max becomes 80.
            if (_scheduleUnitsType == ScheduleUnitsType.Temperature)
            {
                maxValue = (float)Math.Ceiling((double)(maxValue / 10f)) * 10f;
                minValue = 999999;
                for (int i = 0; i < _numValues; i++)
                {
                    if (vals[i] < minValue) { minValue = vals[i]; }
                }
                minValue = (float)Math.Floor((double)(minValue / 10f)) * 10f;
                if (maxValue <= minValue) { maxValue = minValue + 10f; }
            }
            if (_scheduleUnitsType == ScheduleUnitsType.OnOff)
            {
                maxValue = 1;
            }

            // graphBottom is the height of the x-label band (font height plus 5). graphLeft is the
            // widest y label plus 5 plus 20, so the rotated axis title fits to the left of the
            // labels.
            int topPad = 5;
            int bottomPad = 20;
            float graphBottom = Font.Height + topPad;
            int leftPad = topPad;
            int rightPad = leftPad;

            int graphLeft = 0;
            for (int i = 0; i <= ySeparations; i++)
            {
                float width = e.Graphics.MeasureString(String.Format(yAxisFormat, (((maxValue - minValue) * (ySeparations - i) / ySeparations) + minValue)), Font).Width;
                if (width > graphLeft) { graphLeft = (int)width; }
            }
            graphLeft = graphLeft + leftPad + bottomPad;

            float graphHeight = panel1.Height - graphBottom - topPad;
            int graphWidth = panel1.Width - graphLeft - rightPad;

            // Background
            DisplayBuffer.BufferGraphics.FillRectangle(new SolidBrush(Color.White), graphLeft, topPad, graphWidth, graphHeight);

            // Bars and Lines
            SolidBrush sb = new SolidBrush(Color.LightGray);
            Pen pn = new Pen(Color.DarkGray);
            StringFormat drawFormat = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
            int currX = graphLeft;
            for (int i = 0; i < _numValues; i++)
            {
                // Each bar's right edge is computed from its cumulative index with integer
                // division, so widths differ by at most a pixel but always add up to graphWidth.
                // With a width of 100 and 24 values, the edges fall at 4, 8, 12, 16, 20, 25.
                int bw = (graphLeft + ((i + 1) * graphWidth / _numValues)) - currX;
                // Top and height are scaled from min to max. With a height of 200, a range of 0 to
                // 1 and a value of 0.25, h is 50 and t is 5 + 200 - 50 = 155.
                float t = topPad + graphHeight - graphHeight * (vals[i] - minValue) / (maxValue - minValue);
                float h = graphHeight * (vals[i] - minValue) / (maxValue - minValue);
                DisplayBuffer.BufferGraphics.FillRectangle(sb, currX, t, bw, h);
                DisplayBuffer.BufferGraphics.DrawRectangle(pn, currX, t, bw, h);
                currX = currX + bw;
            }

            string[] monthNames = new string[] { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
            // Hour indices at which annual mode draws a dashed vertical divider.
            int[] monthBounds = new int[] { 744, 1416, 2160, 2880, 3624, 4344, 5088, 5832, 6552, 7296, 8016 };

            if (CompareValue.Visible)
            {
                // The compare line is drawn only when the column is visible and at least one
                // normalized compare value is above zero.
                bool hasCompareValues = false;
                for (int i = 0; i < _numValues; i++)
                {
                    if (compareVals[i] > 0) { hasCompareValues = true; }
                }
                if (hasCompareValues)
                {
                    currX = graphLeft;
                    Pen pn2 = new Pen(Color.DarkGoldenrod, 3);
                    for (int i = 0; i < _numValues; i++)
                    {
                        int bw = (graphLeft + ((i + 1) * graphWidth / _numValues)) - currX;
                        float t = topPad + graphHeight - graphHeight * (compareVals[i] - minValue) / (maxValue - minValue);
                        DisplayBuffer.BufferGraphics.DrawLine(pn2, currX, t, currX + bw, t);
                        // Vertical joins turn the segments into a step line; annual mode draws
                        // only the horizontal segments.
                        if ((i < _numValues - 1) && (_numValues != 8760))
                        {
                            float tn = topPad + graphHeight - graphHeight * (compareVals[i + 1] - minValue) / (maxValue - minValue);
                            DisplayBuffer.BufferGraphics.DrawLine(pn2, currX + bw, t, currX + bw, tn);
                        }
                        currX = currX + bw;
                    }
                }
            }

            currX = graphLeft;
            // The same pen, now dashed, draws the dividers and the horizontal gridlines.
            pn.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
            int monthCount = 0;
            for (int i = 0; i < _numValues; i++)
            {
                int bw = Convert.ToInt32(graphLeft + ((i + 1) * graphWidth / _numValues)) - currX;
                if (_numValues == 8760)
                {
                    // Annual labels go at hours 360, 1080 and so on every 720, which gives 12
                    // labels ending at 8280.
                    if (i % 720 == 360)
                    {
                        if (monthCount <= monthNames.Count()) { DisplayBuffer.BufferGraphics.DrawString(monthNames[monthCount], Font, Brushes.Black, new PointF(currX + bw / 2, topPad + graphHeight + graphBottom / 2), drawFormat); }
                        monthCount++;
                    }
                    if (monthBounds.Contains(i))
                    {
                        DisplayBuffer.BufferGraphics.DrawLine(pn, currX, topPad, currX, topPad + graphHeight);
                    }
                }
                else if (_numValues == 24)
                {
                    DisplayBuffer.BufferGraphics.DrawString(Convert.ToString(i + 1), Font, Brushes.Black, new PointF(currX + bw / 2, topPad + graphHeight + graphBottom / 2), drawFormat);
                    // Hourly dividers fall before hours 1, 7, 13 and 19, and monthly ones before
                    // Jan, Apr, Jul and Oct; the first coincides with the left edge.
                    if (i % (_numValues / 4) == 0)
                    {
                        DisplayBuffer.BufferGraphics.DrawLine(pn, currX, topPad, currX, topPad + graphHeight);
                    }
                }
                else if (_numValues == 12)
                {
                    DisplayBuffer.BufferGraphics.DrawString(monthNames[i], Font, Brushes.Black, new PointF(currX + bw / 2, topPad + graphHeight + graphBottom / 2), drawFormat);
                    if (i % (_numValues / 4) == 0)
                    {
                        DisplayBuffer.BufferGraphics.DrawLine(pn, currX, topPad, currX, topPad + graphHeight);
                    }
                }
                currX = currX + bw;
            }

            // Text
            drawFormat.Alignment = StringAlignment.Far;
            // Labels run from max at the top to min at the bottom and are right-aligned 5 pixels
            // left of the plot; only the inner gridlines are drawn, since the boundary rectangle
            // covers the top and bottom.
            for (int i = 0; i <= ySeparations; i++)
            {
                float v = topPad + (graphHeight * i / ySeparations);
                DisplayBuffer.BufferGraphics.DrawString(String.Format(yAxisFormat, (((maxValue - minValue) * (ySeparations - i) / ySeparations) + minValue)), Font, Brushes.Black, new PointF(graphLeft - topPad, v), drawFormat);
                if (i != 0 && i != ySeparations)
                {
                    DisplayBuffer.BufferGraphics.DrawLine(pn, graphLeft, v, graphLeft + graphWidth, v);
                }
            }

            // Boundary
            DisplayBuffer.BufferGraphics.DrawRectangle(new Pen(Color.Black), graphLeft, topPad, graphWidth, graphHeight);

            // Y-Axis Label
            string yAxisType = string.Empty;
            // The axis title is the checked menu item's text, or empty if none is checked.
            if (enteredValuesToolStripMenuItem.Checked) { yAxisType = enteredValuesToolStripMenuItem.Text; }
            if (averageTo10ToolStripMenuItem.Checked) { yAxisType = averageTo10ToolStripMenuItem.Text; }
            else if (sumTo1ToolStripMenuItem.Checked) { yAxisType = sumTo1ToolStripMenuItem.Text; }
            else if (peakIs10ToolStripMenuItem.Checked) { yAxisType = peakIs10ToolStripMenuItem.Text; }
            // Moves the origin to half the panel's left and bottom, which is the middle of its
            // left edge, then rotates so the text reads upward, centred by the negative half-width
            // offset. The reset keeps the rotation from affecting later drawing.
            SizeF point = new SizeF(panel1.ClientRectangle.Left, panel1.ClientRectangle.Bottom);
            DisplayBuffer.BufferGraphics.TranslateTransform(point.Width / 2, point.Height / 2);
            DisplayBuffer.BufferGraphics.RotateTransform(-90);
            point = DisplayBuffer.BufferGraphics.MeasureString(yAxisType, Font);
            DisplayBuffer.BufferGraphics.DrawString(yAxisType, Font, Brushes.Black, (-1 * point.Width / 2), 0);
            DisplayBuffer.BufferGraphics.ResetTransform();

            // Update view
            DisplayBuffer.Render(e.Graphics);
            // The buffer is disposed after each paint and created again at the start of the next.
            DisplayBuffer.Dispose();
        }

        private void DataGridView1_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Any cell change, typed or pasted, redraws the graph.
            panel1.Invalidate();
        }

        private void ScheduleWizardTab_Resize(object sender, EventArgs e)
        {
            panel1.Invalidate();
        }

        private void EnteredValuesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // CheckOnClick toggles the clicked item and each handler clears the other three, so at
            // most one stays checked. Clicking the checked item clears it, leaving none checked
            // and the values unscaled.
            sumTo1ToolStripMenuItem.Checked = false;
            averageTo10ToolStripMenuItem.Checked = false;
            peakIs10ToolStripMenuItem.Checked = false;
            panel1.Invalidate();
        }

        private void SumTo1ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            enteredValuesToolStripMenuItem.Checked = false;
            averageTo10ToolStripMenuItem.Checked = false;
            peakIs10ToolStripMenuItem.Checked = false;
            panel1.Invalidate();
        }

        private void AverageTo10ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            enteredValuesToolStripMenuItem.Checked = false;
            sumTo1ToolStripMenuItem.Checked = false;
            peakIs10ToolStripMenuItem.Checked = false;
            panel1.Invalidate();
        }

        private void PeakIs10ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            enteredValuesToolStripMenuItem.Checked = false;
            sumTo1ToolStripMenuItem.Checked = false;
            averageTo10ToolStripMenuItem.Checked = false;
            panel1.Invalidate();
        }

        private void CmsPopup_Opening(object sender, CancelEventArgs e)
        {
            // The graph menu opens only when the units type equals enum value 0 and the
            // constructor did not disable it.
            if (_scheduleUnitsType != 0 || _disableGraphRightClick) { e.Cancel = true; }
        }

        private void CopyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                CopyData();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void PasteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                PasteData();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void CmsGrid_Opening(object sender, CancelEventArgs e)
        {
            // Paste needs clipboard text, a selection and a writable grid; Copy needs only a
            // selection. This menu is attached to the value and compare columns.
            pasteToolStripMenuItem.Enabled = (Clipboard.ContainsText() && dataGridView1.SelectedCells.Count > 0 && !_isReadOnly);
            copyToolStripMenuItem.Enabled = (dataGridView1.SelectedCells.Count > 0);
        }

        private void ScheduleWizardTab_Load(object sender, EventArgs e)
        {
            // Clears the grid's default selection so no cell shows as selected when the control
            // first appears.
            dataGridView1.ClearSelection();
        }
    }
}
