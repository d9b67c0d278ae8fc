/*
 * Draws a grid for a BEopt case. Each non-header row of a view axis gets a row of small colored
 * bars, one per design option, placed left to right by the option's place in the row's list of
 * available options; each column stands for a selected output point. InitializeView, or
 * LayoutView, which ends by calling it, must run before painting: it stores the case and axis,
 * sizes columns and bars, builds the rows, then fills the columns. UpdateView later rebuilds from
 * the stored case and axis. With one or two output points selected there is one column with cost
 * and option-name labels to its right; with more, one column per point with dotted dividers and
 * red or green offset lines. Mouse moves hit-test the built cells to show a tooltip, and
 * right-clicks and scroll changes are handed to the parent chart control.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    public class BEoptEfficiencyCostsGridControl : UserControl
    {
        /// <summary>
        /// Set only by InitializeView; painting and UpdateView read the output points and designs
        /// from it.
        /// </summary>
        private BEoptCase _beoptCase;
        private ChartGrid _chartGrid;
        /// <summary>
        /// Cell under the mouse with a non-null DisplayValue, or null; OnPaint draws its tooltip.
        /// </summary>
        private ChartCell _mouseOverCell;
        /// <summary>
        /// Supplies one entry per grid row, and the top and height of every row and column; the
        /// grid is laid out to match this axis.
        /// </summary>
        private ViewAxis _viewAxis;
        /// <summary>
        /// Graphics and bitmap used only by ExportImage; they stay in these fields after the export
        /// returns.
        /// </summary>
        private Graphics _drawBuffer;
        private readonly VScrollBar _scrollbar;
        private Bitmap _bmpBuffer;

        private const int ColDividingLineWidth = 2;
        private const float DiffLineWidth = 2;

        /// <summary>
        /// Multipliers applied to a label cell's X coordinate: the cost text is right-aligned at
        /// X*1.17 and the option name starts at X*1.2, so the two do not overlap.
        /// </summary>
        private const float valueMult = 1.17f;
        private const float labelMult = 1.2f;

        /// <summary>
        /// Largest selected option number over all rows, from CalcMaxCellWidth; CalcCellWidth
        /// divides the column width by it.
        /// </summary>
        private int _maxColsForSeries;
        /// <summary>
        /// _colWidth is the width of one output-point column; _cellWidth is the width of one option
        /// bar, at most 12.
        /// </summary>
        private int _colWidth;
        private int _cellWidth;

        private int _numSelected;
        /// <summary>
        /// Label positions of the last cost label built in InitializeSingleColumn, exposed for the
        /// parent to line up its totals.
        /// </summary>
        private int _totalValuePosition;
        private int _totalLabelPosition;

        /// <summary>
        /// Prefix put before option names shown as wearing out in retrofit cases; CellHasBeenAdded
        /// strips it again before comparing names.
        /// </summary>
        private const string wearOutStr = "[Wear Out] ";

        private IContainer components;

        public BEoptEfficiencyCostsGridControl()
        {
            this.InitializeComponent();
            try
            {
                // In the designer no handlers are hooked and no scrollbar is created, so
                // _scrollbar stays null there and the scrollbar methods can only run at run time.
                if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
                {
                    this.MouseMove += BEoptEfficiencyCostsGridControl_MouseMove;
                    this.MouseClick += BEoptEfficiencyCostsGridControl_MouseClick;
                    this.MouseEnter += BEoptEfficiencyCostsGridControl_MouseEnter;

                    //Create View Bar
                    _scrollbar = new VScrollBar();
                    // Docked right, so the scrollbar takes
                    // SystemInformation.VerticalScrollBarWidth from the right edge; the column
                    // width and tooltip placement leave that width out.
                    Controls.Add(_scrollbar);
                    _scrollbar.Dock = DockStyle.Right;
                    _scrollbar.Visible = true;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        public BEoptCase BeoptCase
        {
            get { return _beoptCase; }
        }

        #region Scrollbar methods
        
        /// <summary>
        /// Lets the parent react to the user dragging or clicking this scrollbar; the handler is
        /// attached straight to the control's own scrollbar.
        /// </summary>
        public void RegisterForScrollEvent(ScrollEventHandler method)
        {
            _scrollbar.Scroll += method;
        }

        /// <summary>
        /// Moves by a relative amount, for example from wheel steps, going through
        /// SetScrollbarValue so the result is clamped and the parent told.
        /// </summary>
        public void ShiftScrollbarValue(int val)
        {
            SetScrollbarValue(_scrollbar.Value + val);
        }

        /// <summary>
        /// Clamps the requested value into range and, if the value really changed, tells the parent
        /// chart control to scroll by the old and new values. Example: Maximum 1000, LargeChange
        /// 400, request 700 gives 600; request -5 gives Minimum.
        /// </summary>
        public void SetScrollbarValue(int val)
        {
            // When the control is taller than the axis the whole grid is visible, so the value is
            // left as it is.
            if (_viewAxis != null)
                if (this.Height > _viewAxis.Bounds.Height) //Don't adjust value if there is no scrollbar.
                    return;
            
            int currentY = _scrollbar.Value;

            if (val < _scrollbar.Minimum)
            {
                _scrollbar.Value = _scrollbar.Minimum;
            }
            else if (val > (_scrollbar.Maximum - _scrollbar.LargeChange) && _scrollbar.Maximum > _scrollbar.LargeChange)
            {
                _scrollbar.Value = _scrollbar.Maximum - _scrollbar.LargeChange;
            }
            else
            {
                _scrollbar.Value = val;
            }
            int newY = _scrollbar.Value;
            // No call when the clamped value equals the old one, so repeated requests at the end
            // of the range do not make the parent scroll again.
            if (currentY != newY)
            {
                ((BEoptEfficiencyCostsChartControl)this.Parent).ScrollMe(currentY, newY, ScrollEventType.SmallIncrement); //If the scroll buttons are moved to manually change y scroll value
            }
        }

        /// <summary>
        /// Sets the value directly, without clamping or notifying the parent.
        /// </summary>
        public void ResetScrollbar()
        {
            _scrollbar.Value = 0;
        }

        /// <summary>
        /// The wheel goes to the control that has focus, which is why MouseEnter takes focus.
        /// </summary>
        public void RegisterForMouseWheelEvent(MouseEventHandler method)
        {
            this.MouseWheel += method;
        }

        #endregion

        #region Paint Methods  

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            try
            {
                if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
                {
                    // Nothing is drawn before a case with output has been given through
                    // InitializeView.
                    if (_beoptCase == null || !_beoptCase.HasOutput)
                        return;

                    // Runs on every paint so the scroll range follows the current control height
                    // and axis height.
                    CalcClientViewableSize();

                    // The grid is drawn first: DrawCells sets OverrideActive, which the tooltip
                    // check just below reads, and the tooltip must lie on top of the bars.
                    DrawGrid(e.Graphics);

                    if (_mouseOverCell != null)
                    {
                        if (_mouseOverCell.IsActive || _mouseOverCell.OverrideActive)
                        {
                            e.Graphics.FillRectangle(Brushes.White, _mouseOverCell.TooltipRect);
                            e.Graphics.DrawString(_mouseOverCell.DisplayValue, this.Font, Brushes.Black, _mouseOverCell.TooltipRect.Left, _mouseOverCell.TooltipRect.Top);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Moves the cell bounds for a new scroll offset by way of ChartGrid.UpdatePositions, then
        /// repaints with them.
        /// </summary>
        internal void UpdateChartGridPositions(Point autoScrollPosition)
        {
            _chartGrid.UpdatePositions(autoScrollPosition);
            this.Invalidate();
        }

        /// <summary>
        /// The page-size scheme: LargeChange is the visible height and Maximum the full axis
        /// height, so the thumb size shows how much of the grid is on screen.
        /// </summary>
        private void CalcClientViewableSize()      //Sets the size of the control based on the size of the container
        {
            if (_viewAxis != null)
            {
                _scrollbar.Minimum = 0;
                _scrollbar.SmallChange = 14;
                _scrollbar.LargeChange = this.Height; //Matches client height
                _scrollbar.Maximum = _viewAxis.Bounds.Height; //Maximum is page height
            }
        }

        #endregion

        #region Mouse methods

        private void BEoptEfficiencyCostsGridControl_MouseEnter(object sender, EventArgs e)
        {
            // Focus is taken only while this form already has it, so hovering does not pull focus
            // from another window, yet wheel events reach this control.
            if (this.FindForm().ContainsFocus)
                this.Focus();
        }

        private void BEoptEfficiencyCostsGridControl_MouseMove(object sender, MouseEventArgs e)
        {
            // Set the tip if available:
            try
            {
                // The old cell is kept so its tooltip area can be invalidated and erased once the
                // mouse moves to another cell.
                ChartCell lastMouseOverCell = _mouseOverCell;
                MouseOverValue(e);

                if (_mouseOverCell != null)
                {
                    Size tipSize;
                    // The string is measured with the control's font, the same one OnPaint uses to
                    // draw the tooltip, so the box fits the text.
                    using (Graphics g = this.CreateGraphics())
                        tipSize = g.MeasureString(_mouseOverCell.DisplayValue, this.Font).ToSize();
                    //Update tip size
                    Rectangle newTooltipRect = new Rectangle(new Point(_mouseOverCell.Bounds.X + _mouseOverCell.Bounds.Width + 10, _mouseOverCell.Bounds.Y), tipSize);
                    // The tip goes 10 pixels right of the cell; if it would reach under the docked
                    // scrollbar it is put 10 pixels left of the cell instead.
                    if (newTooltipRect.Right > this.Width - SystemInformation.VerticalScrollBarWidth)
                        newTooltipRect = new Rectangle(new Point(_mouseOverCell.Bounds.X - 10 - tipSize.Width, _mouseOverCell.Bounds.Y), tipSize);
                    // Padding: 2 pixels wider, 5 taller and moved up 2, so the white box frames
                    // the text.
                    newTooltipRect.Width += 2;
                    newTooltipRect.Y -= 2;
                    newTooltipRect.Height += 5;
                    _mouseOverCell.TooltipRect = newTooltipRect;

                    // Only the old and new tooltip areas are repainted while the mouse is over a
                    // cell; leaving all cells repaints the whole control so the last tooltip goes
                    // away.
                    this.Invalidate(newTooltipRect);
                    if (lastMouseOverCell != null)
                        this.Invalidate(lastMouseOverCell.TooltipRect);
                }
                else
                    this.Invalidate();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Scans rows and then cells in order and takes the first cell whose bounds contain the
        /// point and whose DisplayValue is set; cells without a DisplayValue never get a tooltip.
        /// </summary>
        private void MouseOverValue(MouseEventArgs e)
        {
            if (_chartGrid == null)
                return;
            
            for (int row = 0; row < _chartGrid.Rows.Count; row++)
            {
                for (int col = 0; col < _chartGrid.Rows[row].Cells.Count; col++)
                {
                    if (_chartGrid.Rows[row].Cells[col].Bounds.Contains(e.X, e.Y))
                    {
                        if (_chartGrid.Rows[row].Cells[col].DisplayValue != null)
                        {
                            _mouseOverCell = _chartGrid.Rows[row].Cells[col];
                            return;
                        }
                    }
                }
            }
            _mouseOverCell = null;
        }

        private void BEoptEfficiencyCostsGridControl_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                // Each click is logged; only the right button does more, opening the parent's
                // context menu at the click position.
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if (e.Button == MouseButtons.Right)
                    ((BEoptEfficiencyCostsChartControl)this.Parent).ShowContextMenu(this, e.X, e.Y);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #endregion

        #region Initialization
        /// <summary>
        /// Places the control at loc and stretches it to the right edge of the parent chart
        /// control, then re-clamps the scroll value for the new height and rebuilds the whole view
        /// from the stored case and axis.
        /// </summary>
        internal void LayoutView(Point loc, int grid_height)
        {
            this.Left = loc.X;
            this.Top = loc.Y;

            // The parent is cast to BEoptEfficiencyCostsChartControl, as in SetScrollbarValue and
            // the click handler, so this control must sit inside that type.
            BEoptEfficiencyCostsChartControl beoptEfficiencyCostsChartControl = (BEoptEfficiencyCostsChartControl)this.Parent;
            this.Width = beoptEfficiencyCostsChartControl.Bounds.Width - this.Left;
            this.Height = grid_height;

            CalcClientViewableSize();
            SetScrollbarValue(_scrollbar.Value);
            InitializeView(_beoptCase, _viewAxis);
        }

        /// <summary>
        /// The order matters: column width is needed by the row bounds, rows by the largest option
        /// number, that number by the bar width, and the bar width by the cell positions in the
        /// columns. A null case leaves the view unchanged.
        /// </summary>
        internal void InitializeView(BEoptCase beoptCase, ViewAxis viewAxis)
        {
            if (beoptCase == null)
                return;

            _viewAxis = viewAxis;
            this._beoptCase = beoptCase;
            _numSelected = _beoptCase.NumberOfSelectedOutputPoints;
            int numCols = GetNumColumns();

            _chartGrid = new ChartGrid(numCols);

            CalcColumnWidth(numCols);

            InitializeRows();
            CalcMaxCellWidth();
            CalcCellWidth();
            InitializeOutputPointColumns(_numSelected);

            CalcClientViewableSize();

            this.Invalidate();
        }

        /// <summary>
        /// Rebuilds rows and columns for a changed selection of output points, reusing the stored
        /// axis and the _maxColsForSeries from the last InitializeView, since CalcMaxCellWidth is
        /// not called here.
        /// </summary>
        internal void UpdateView()
        {
            _numSelected = _beoptCase.NumberOfSelectedOutputPoints;
            int numCols = GetNumColumns();

            _chartGrid = new ChartGrid(numCols);

            CalcColumnWidth(numCols);

            CalcCellWidth();

            InitializeRows();
            InitializeOutputPointColumns(_numSelected);

            this.Invalidate();
        }

        public int ColumnWidth()
        {
            return _colWidth;
        }

        public ChartGrid ChartGrid
        {
            get { return _chartGrid; }
        }

        public int NumSelected
        {
            get { return _numSelected; }
        }

        public bool OnlyRefSelected
        {
            // True when exactly one output point is selected and it is the case's reference point.
            get { return (_numSelected == 1) && _beoptCase.RefOutputPoint.IsSelected; }
        }

        public int TotalValuePosition
        {
            get { return _totalValuePosition; }
        }

        public int TotalLabelPosition
        {
            get { return _totalLabelPosition; }
        }

        //Each row contains the cells for each column, columns represent the output points, cells represent the design options
        private void InitializeRows()
        {
            for (int i = 0; i < _viewAxis.Cells.Count; i++)
            {
                ChartRow chartRow = new ChartRow();

                // The row is as wide as all selected output points side by side and takes its top
                // and height from the matching axis entry.
                chartRow.Bounds = new Rectangle(this.Left, _viewAxis.Cells[i].Bounds.Top, (_beoptCase.NumberOfSelectedOutputPoints * _colWidth), _viewAxis.Cells[i].Bounds.Height);

                if (_viewAxis.Cells[i].IsHeader)
                {
                    chartRow.IsHeader = true;
                    if (_viewAxis.Cells[i].Tag != null)
                        chartRow.Tag = ((Group)_viewAxis.Cells[i].Tag).Name;
                    else
                        chartRow.Tag = _viewAxis.Cells[i].Value.ToString();
                }
                else
                {
                    // Non-header axis entries carry a Category as Tag; its options give the list
                    // against which bar positions are counted.
                    Category cat = (Category)_viewAxis.Cells[i].Tag;       //Get design option           
                    if (cat != null)
                        chartRow.Tag = cat.Name;
                    else
                        chartRow.Tag = _viewAxis.Cells[i].Value.ToString();

                    //Add available canon options for cost calc
                    foreach (BEoptDesign design in _beoptCase.Designs)
                    {
                        // The first design that is neither Upgrade2 nor Multiple supplies the
                        // available options; the break stops at that one.
                        if (design.DesignType != BEoptDesign.DesignTypeEnum.Upgrade2 && design.DesignType != BEoptDesign.DesignTypeEnum.Multiple)
                        {
                            chartRow.AvailableOptions = cat.AvailableDesignOptionsForCategory(design, BEoptProject.ShowNonMeasureOptions);
                            break;
                        }
                    }

                    //Find max selected option number for the currect row, design type multiple is spread out over multiple columns - do not include in this calc.
                    chartRow.MaxSelectedOptionNum = 1;
                    // MaxSelectedOptionNum is the 1-based place of the furthest selected option in
                    // any non-Multiple design, at least 1. Example: options A, B, C, D with C
                    // selected in one design and A in another gives 3.
                    foreach (BEoptDesign design in _beoptCase.Designs)
                    {
                        if (design.DesignType != BEoptDesign.DesignTypeEnum.Multiple)       
                        {
                            int optNum = 0;
                            foreach (DesignOption option in cat.AvailableDesignOptionsForCategory(design, BEoptProject.ShowNonMeasureOptions))
                            {
                                optNum++;
                                if (option.Selected && optNum > chartRow.MaxSelectedOptionNum)
                                {
                                    chartRow.MaxSelectedOptionNum = optNum;
                                }
                            }
                        }
                    }
                }
                _chartGrid.Rows.Add(chartRow);
            }
        }

        /// <summary>
        /// Zero to two selected points map to a single grid column, because in those cases one
        /// column shows the second point against the reference or first point; three or more get
        /// one column each.
        /// </summary>
        private int GetNumColumns()     //We always want to show two columns for one output point.
        {
            int numSelected = _numSelected;
            if (numSelected >= 0 && numSelected <= 2)
                return 1;
            else
                return _numSelected;
        }

        #region Output Points

        /// <summary>
        /// One point is drawn against the reference point, two as the second against the first; for
        /// any other count every selected point gets its own column.
        /// </summary>
        private void InitializeOutputPointColumns(int numSelected)
        {
            switch (numSelected)
            {
                case 1:
                    InitializeSingleColumn(_beoptCase.SelectedOutputPoints[0], _beoptCase.RefOutputPoint);
                    break;
                case 2:
                    // If the reference point is one of the two, the first point's bars are gray
                    // like a reference; otherwise they are purple.
                    bool isRef = _beoptCase.RefOutputPoint.IsSelected;
                    InitializeSingleColumn(_beoptCase.SecondOutputPoint, _beoptCase.FirstOutputPoint, isRef); //Only one return column needed
                    break;
                default:
                    InitializeMultiColumns(_beoptCase.SelectedOutputPoints, numSelected);    //Return all columns
                    break;
            }
        }

        /// <summary>
        /// Builds one column in three passes per non-header row, so later colors win: light gray
        /// for every option the case selects in the category, gray or purple for the reference or
        /// first point, blue for the shown point. Cells already added are recolored rather than
        /// duplicated, and each blue option also gets a text cell with its cost.
        /// </summary>
        private void InitializeSingleColumn(OutputPoint selectedOP, OutputPoint refOrFirstOutputPoint, bool isReferenceOP = true)
        {
            int cellIndex = -1;

            //Set display bounds for columns
            _chartGrid.Columns[0].Name = selectedOP.Name;
            _chartGrid.Columns[0].Bounds = new Rectangle(0, _viewAxis.Bounds.Top, _colWidth, _viewAxis.Bounds.Height);
            _chartGrid.Columns[0].IsActive = selectedOP.IsActive;
            
            for (int i = 0; i < _viewAxis.Cells.Count; i++)
            {
                ChartCell newCell;
                if (!_viewAxis.Cells[i].IsHeader)             //Do not add cells to header
                {
                    Category cat = ((Category)_viewAxis.Cells[i].Tag);           //Get the row category                
                
                    //Get selected design option for this category
                    IList<DesignOption> selectedOptions = selectedOP.GetSelectedDesignOptionsByCategory(cat.ID);
                    IList<DesignOption> referenceOptions = refOrFirstOutputPoint.GetSelectedDesignOptionsByCategory(cat.ID);
                    IList<DesignOption> designOptions = _beoptCase.SelectedDesignOptionsInCategory(cat, false); 
                    
                    //Draw lines for canonical options that are not selected (we still want to show pos 1 - 4)
                    for (int k = 0; k < designOptions.Count; k++)
                    {
                        int valuePos;
                        string value;
                        // GetValuePosition gives the bar's 1-based place among the row's available
                        // options and the text to show for it.
                        valuePos = GetValuePosition(_chartGrid.Rows[i].AvailableOptions, designOptions[k], out value);                        

                        newCell = AddNewCell(0, i, valuePos);
                        newCell.Value = value;
                        newCell.Color = Brushes.LightGray;
                        _chartGrid.Rows[i].Add(newCell);
                    }
                    
                    //Draw lines for reference options
                    for (int k = 0; k < referenceOptions.Count; k++)
                    {
                        // A found cell is only recolored, so one bar per option remains and the
                        // drawn color is the one of the last pass that matched it.
                        if (CellHasBeenAdded(i, referenceOptions[k].Option.Name, out cellIndex))
                        {
                            _chartGrid.Rows[i].Cells[cellIndex].Color = isReferenceOP ? Brushes.Gray : Brushes.Purple;
                        }
                        else
                        {
                            int valuePos;
                            string value;

                            valuePos = GetValuePosition(_chartGrid.Rows[i].AvailableOptions, referenceOptions[k], out value);
                            newCell = AddNewCell(0, i, valuePos);
                            newCell.Value = value;
                            newCell.Color = isReferenceOP ? Brushes.Gray : Brushes.Purple;
                            _chartGrid.Rows[i].Add(newCell);
                        }
                    }

                    //Draw lines for selected options
                    for (int k = 0; k < selectedOptions.Count; k++)
                    {
                        string value = string.Empty;
                        int valuePos = 0;

                        if (CellHasBeenAdded(i, selectedOptions[k].Option.Name, out cellIndex))
                        {
                            _chartGrid.Rows[i].Cells[cellIndex].Color = Brushes.Blue;
                        }
                        else
                        {
                            valuePos = GetValuePosition(_chartGrid.Rows[i].AvailableOptions, selectedOptions[k], out value);
                            newCell = AddNewCell(0, i, valuePos);
                            newCell.Value = value;
                            newCell.Color = Brushes.Blue;
                            _chartGrid.Rows[i].Add(newCell);
                        }

                        //Add number label
                        newCell = AddNewCell(0, i, valuePos);
                        newCell.IsText = true;
                        // The label cell sits just right of the column, in the space
                        // CalcColumnWidth kept free by sizing for two columns.
                        newCell.Bounds = new Rectangle(_chartGrid.Columns[0].Bounds.Right + 2, _viewAxis.Cells[i].Bounds.Top, _cellWidth, _viewAxis.Cells[0].Bounds.Height);
                        _totalLabelPosition = (int)Math.Round(newCell.Bounds.X * labelMult);
                        _totalValuePosition = (int)Math.Round(newCell.Bounds.X * valueMult);

                        Single val;
                        // With incremental costs the label shows this point's value less the
                        // reference or first point's value in the case's options metric; otherwise
                        // the plain value.
                        if (!_beoptCase.OptionsUseIncrementalCosts)
                        {
                            val = selectedOP.OptionsValueInCategory(cat.ID).Value(_beoptCase.OptionsMetric);
                        }
                        else
                        {
                            val = selectedOP.OptionsValueInCategory(cat.ID).Value(_beoptCase.OptionsMetric) - refOrFirstOutputPoint.OptionsValueInCategory(cat.ID).Value(_beoptCase.OptionsMetric);
                        }
                        // Negative values are written as a minus sign before the currency of the
                        // absolute value, so the sign does not depend on the culture's negative
                        // currency pattern. Example: -1234.6 is shown as a minus before the
                        // currency text for 1235, since C0 rounds to whole units.
                        if (val < 0)
                        {
                            newCell.DisplayValue = "-" + $"{(val * -1):C0}";
                        }
                        else
                        {
                            newCell.DisplayValue = $"{val:C0}";
                        }
                        newCell.Value = value;
                        _chartGrid.Rows[i].Add(newCell);
                    }
                }
                else
                {
                    //Empty cell for header row or bottom import costs header
                    newCell = AddNewCell(0, i, 0);                  
                    _chartGrid.Rows[i].Add(newCell);
                }
            }
        }
        
        /// <summary>
        /// Looks through the row's cells for a DisplayValue that equals optionName once the
        /// wear-out prefix is removed; returns the first index found, or -1 and false.
        /// </summary>
        private bool CellHasBeenAdded(int row, string optionName, out int cellIndex)
        {
            cellIndex = -1;
            for (int i = 0; i < _chartGrid.Rows[row].Cells.Count; i++)
            {
                if (_chartGrid.Rows[row].Cells[i].DisplayValue != null)
                {
                    if (_chartGrid.Rows[row].Cells[i].DisplayValue.Replace(wearOutStr, "") == optionName)
                    {
                        cellIndex = i;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Gives each output point its own column, placed at index times the column width, and
        /// stops after numSelected columns even if more points are passed.
        /// </summary>
        private void InitializeMultiColumns(IList<OutputPoint> outputPoints, int numSelected)
        {
            int colCounter = 0;
            for (int i = 0; i < outputPoints.Count; i++)
            {
                _chartGrid.Columns[colCounter].Name = outputPoints[i].Name;
                _chartGrid.Columns[colCounter].Bounds = new Rectangle(colCounter * _colWidth, _viewAxis.Bounds.Top, _colWidth, _viewAxis.Bounds.Height);
                _chartGrid.Columns[colCounter].IsActive = outputPoints[i].IsActive;
                
                for (int j = 0; j < _viewAxis.Cells.Count; j++)
                {
                    ChartCell newCell;
                    if (!_viewAxis.Cells[j].IsHeader)             //Do not add cells to header
                    {
                        Category optionCategory = (Category)_viewAxis.Cells[j].Tag;
                        IList<DesignOption> designOptions = outputPoints[i].GetSelectedDesignOptionsByCategory(optionCategory.ID);

                        for (int k = 0; k < designOptions.Count; k++)
                        {
                            int valuePos;
                            string value;
                            valuePos = GetValuePosition(_chartGrid.Rows[j].AvailableOptions, designOptions[k], out value);

                            newCell = AddNewCell(colCounter, j, valuePos);
                            // Bars take the point's active state, so DrawCells can treat inactive
                            // points apart; the option name also serves as tooltip text.
                            newCell.IsActive = outputPoints[i].IsActive;
                            newCell.Color = Brushes.Blue;
                            newCell.DisplayValue = value;
                            newCell.Value = value;
                            _chartGrid.Rows[j].Add(newCell);
                        }
                    }
                    else
                    {
                        newCell = AddNewCell(colCounter, j, 0);
                        _chartGrid.Rows[j].Add(newCell);
                    }
                }
                colCounter++;
                if (colCounter == numSelected)
                    break;
            }
        }

        #endregion

        /// <summary>
        /// Builds a cell but leaves adding it to a row to the caller. Its left edge is the column's
        /// left plus (position - 1) bar widths plus 2. Example: column left 0, position 3, bar
        /// width 12 gives left 26.
        /// </summary>
        private ChartCell AddNewCell(int colCounter, int j, int valuePosition)
        {
            ChartCell newCell = new ChartCell();

            newCell.ColIndex = colCounter;
            newCell.ValuePosition = valuePosition;
            newCell.Bounds = new Rectangle(_chartGrid.Columns[colCounter].Bounds.Left + ((newCell.ValuePosition - 1) * _cellWidth) + 2, _viewAxis.Cells[j].Bounds.Top, _cellWidth, _viewAxis.Cells[j].Bounds.Height);
            return newCell;
        }

        /// <summary>
        /// Counts through availableOptions until the name matches and returns that 1-based index;
        /// with no match it returns Count + 1 and an empty value.
        /// </summary>
        private int GetValuePosition(IList<DesignOption> availableOptions, DesignOption selectedOption, out string value)
        {
            int valPos = 1;
            value = string.Empty;
            BEoptDesign designMultiple = _beoptCase.GetDesign(BEoptDesign.DesignTypeEnum.Multiple);
            foreach (DesignOption option in availableOptions)
            {
                if (selectedOption.Option.Name == option.Option.Name)
                {
                    // Wear-out is shown only for retrofit cases whose option is evaluated as
                    // Equivalent, and only when the category's lifetimes in that design are
                    // neither all 0 nor all infinite.
                    if (_beoptCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit && selectedOption.RetrofitEvalType == RetrofitEvalType.Equivalent 
                        && !option.Design.AllSelectedEconPropsInCategoryAreTheSpecifiedValue(option.Option.Category, EconomicType.Lifetime, designMultiple, 0, false, null)
                        && !option.Design.AllSelectedEconPropsInCategoryAreTheSpecifiedValue(option.Option.Category, EconomicType.Lifetime, designMultiple, EconomicProperty.InfiniteLifetimeValue, true, null))
                    {
                        value = wearOutStr + selectedOption.Option.Name;
                    }
                    else
                    {
                        value = selectedOption.Option.Name;
                    }
                    break;
                }
                valPos++;
            }           
            return valPos;
        }

        #endregion

        #region Grid Sizing
        /// <summary>
        /// One grid column is sized as two, leaving the right half for the cost and name labels.
        /// Example: width 800 less a 17-pixel scrollbar gives 783, so one column is 391 and three
        /// columns are 261 each.
        /// </summary>
        private void CalcColumnWidth(int selectedColumns)
        {
            if (selectedColumns < 3)    //Always size to two columns for one output point
                selectedColumns++;

            _colWidth = (this.Width - SystemInformation.VerticalScrollBarWidth) / selectedColumns;
        }

        /// <summary>
        /// Stays 0 when no row has a positive MaxSelectedOptionNum, which CalcCellWidth handles.
        /// </summary>
        private void CalcMaxCellWidth()
        {
            int maxCols = 0;
            foreach (ChartRow chartRow in _chartGrid.Rows)
            {
                if (chartRow.MaxSelectedOptionNum > maxCols)
                    maxCols = chartRow.MaxSelectedOptionNum;
            }
            _maxColsForSeries = maxCols;
        }
      
        /// <summary>
        /// Integer division of the column width by the largest option number, capped at 12 pixels.
        /// Example: 391 / 5 = 78, capped to 12; 261 / 30 = 8. With 0 the whole column width is the
        /// start value before the cap.
        /// </summary>
        private void CalcCellWidth()  //calculate max cell width based on the number of canonical options available for each category
        {
            double minCellWidth;
            if (_maxColsForSeries == 0)
            {
                minCellWidth = _colWidth;
            }
            else
            {
                minCellWidth = _colWidth / _maxColsForSeries; 
            }

            _cellWidth = (int)minCellWidth;
            if (_cellWidth > 12)
                _cellWidth = 12;
        }

        #endregion

        #region Draw Methods

        /// <summary>
        /// Draws the grid without tooltip on a white bitmap as wide as the control and as tall as
        /// the first column; the returned bitmap is the same object kept in _bmpBuffer.
        /// </summary>
        internal Bitmap ExportImage()
        {
            int width = this.Bounds.Width;
            int height = _chartGrid.Columns[0].Bounds.Height;
            _bmpBuffer = new Bitmap(width, height);
            _drawBuffer = Graphics.FromImage(_bmpBuffer);
            _drawBuffer.Clear(Color.White);
            DrawGrid(_drawBuffer);
            return _bmpBuffer;
        }

        /// <summary>
        /// Header rows are skipped; dividers are drawn only when there is one column per point,
        /// that is, more than two points.
        /// </summary>
        private void DrawGrid(Graphics g)
        {
            if (_chartGrid == null)
                return;
            for (int i = 0; i < _chartGrid.Rows.Count; i++)
            {
                if (!_chartGrid.Rows[i].IsHeader)               //Draw grid cells
                    DrawCells(g, i);
            }

            if (_numSelected > 2)   //Draw column dividing lines
                DrawColumnDividingLines(g);
        }

        /// <summary>
        /// A dotted vertical line runs 2 pixels right of each column's right edge, except after the
        /// last column.
        /// </summary>
        private void DrawColumnDividingLines(Graphics g)
        {
            //Draw dotted lines for dividing columns
            Pen dividingPen = new Pen(Color.Black);
            dividingPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;

            for (int i = 0; i < _chartGrid.Columns.Count - 1; i++)
            {
                g.DrawLine(dividingPen, new Point(_chartGrid.Columns[i].Bounds.X + _chartGrid.Columns[i].Bounds.Width + ColDividingLineWidth, _chartGrid.Columns[i].Bounds.Top), new Point(_chartGrid.Columns[i].Bounds.X + _chartGrid.Columns[i].Bounds.Width + ColDividingLineWidth, _chartGrid.Columns[i].Bounds.Bottom));
            }
        }

        /// <summary>
        /// ActiveValuePosition gives the row's comparison position: inactive bars at that position
        /// are not filled, and offset lines are measured from it.
        /// </summary>
        private void DrawCells(Graphics g, int row)
        {
            int activeValuePosition = _chartGrid.ActiveValuePosition(row);
            
            // A smaller font for the position numbers drawn inside bars.
            Font font = new Font(this.Font.FontFamily, 0.8181818f * this.Font.Size);

            for (int cell = 0; cell < _chartGrid.Rows[row].Cells.Count; cell++)
            {
                // Text cells show the cost right-aligned at X*1.17 and the option name from X*1.2,
                // with the positions also given in TotalValuePosition and TotalLabelPosition.
                if (_chartGrid.Rows[row].Cells[cell].IsText)
                {
                    //Draw count labels 
                    StringFormat format = new StringFormat();
                    format.Alignment = StringAlignment.Far;
                    String text = _chartGrid.Rows[row].Cells[cell].DisplayValue;
                    g.DrawString(text, this.Font, Brushes.Black, new PointF(_chartGrid.Rows[row].Cells[cell].Bounds.Location.X * valueMult, _chartGrid.Rows[row].Cells[cell].Bounds.Location.Y), format);
                    g.DrawString(_chartGrid.Rows[row].Cells[cell].Value.ToString(), this.Font, Brushes.Black, new PointF(_chartGrid.Rows[row].Cells[cell].Bounds.Location.X * labelMult, _chartGrid.Rows[row].Cells[cell].Bounds.Location.Y));
                }
                else if (_chartGrid.Rows[row].Cells[cell].IsActive)
                {
                    g.FillRectangle(_chartGrid.Rows[row].Cells[cell].Color, _chartGrid.Rows[row].Cells[cell].Bounds);
                }
                else
                {
                    // Inactive bars away from the active position are filled and marked
                    // OverrideActive so OnPaint still shows their tooltip.
                    if (activeValuePosition != _chartGrid.Rows[row].Cells[cell].ValuePosition)
                    {
                        g.FillRectangle(_chartGrid.Rows[row].Cells[cell].Color, _chartGrid.Rows[row].Cells[cell].Bounds);
                        _chartGrid.Rows[row].Cells[cell].OverrideActive = true;
                    }

                    if (_numSelected > 2)
                    {
                        DrawOffsetLines(g, row, activeValuePosition, cell);
                    }
                    else
                    {
                        StringFormat format = new StringFormat();
                        format.Alignment = StringAlignment.Center;
                        String text = _chartGrid.Rows[row].Cells[cell].ValuePosition.ToString();
                        SizeF s = g.MeasureString(text, font);
                        // The position number is drawn in white centered in the bar, only if it
                        // fits within the bar width plus 5 pixels.
                        if (s.Width <= _chartGrid.Rows[row].Cells[cell].Bounds.Width + 5)
                            g.DrawString(text, font, Brushes.White, _chartGrid.Rows[row].Cells[cell].Bounds.X + _chartGrid.Rows[row].Cells[cell].Bounds.Width / 2, _chartGrid.Rows[row].Cells[cell].Bounds.Y, format);
                    }
                }
            }
        }

        //Draw offset lines specific for signifying absolute offset position for two output points
        private void DrawOffsetLines(Graphics g, int row, int activeValuePosition, int cell)
        {
            Point point1, point2;
            // A horizontal line through the bar's middle, as long as the distance in bars to the
            // active position. Example: active 4, bar at 2, width 12 gives a red line from the
            // right edge 24 pixels to the right; equal positions draw nothing.
            int diff = Math.Abs(activeValuePosition - _chartGrid.Rows[row].Cells[cell].ValuePosition); //Calc difference for offset calcs
            int y = _chartGrid.Rows[row].Cells[cell].Bounds.Top + _chartGrid.Rows[row].Cells[cell].Bounds.Height / 2;
            if (activeValuePosition > _chartGrid.Rows[row].Cells[cell].ValuePosition)    //draw positive line 
            {
                point1 = new Point(_chartGrid.Rows[row].Cells[cell].Bounds.Right, y); //Draw from middle of cell to offset
                point2 = new Point(_chartGrid.Rows[row].Cells[cell].Bounds.Right + diff * _chartGrid.Rows[row].Cells[cell].Bounds.Width, y);
                g.DrawLine(new Pen(Color.Red, DiffLineWidth), point1, point2);
            }
            else if (activeValuePosition < _chartGrid.Rows[row].Cells[cell].ValuePosition) //draw negative line
            {
                point1 = new Point(_chartGrid.Rows[row].Cells[cell].Bounds.Left, y); //Draw from middle of cell to offset
                point2 = new Point(_chartGrid.Rows[row].Cells[cell].Bounds.Left - diff * _chartGrid.Rows[row].Cells[cell].Bounds.Width, y);
                g.DrawLine(new Pen(Color.LightGreen, DiffLineWidth), point1, point2);
            }
        }
        #endregion

        /// <summary>
        /// Drops the case and grid references when the control is disposed.
        /// </summary>
        private void BEoptEfficiencyCostsGridControl_Disposed(object sender, EventArgs e)
        {
            _beoptCase = null;
            _chartGrid = null;

        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// DoubleBuffered lets the many small fills paint without flicker, and the Disposed handler
        /// is hooked here.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleMode = AutoScaleMode.Inherit;
            this.BackColor = SystemColors.Window;
            this.DoubleBuffered = true;
            this.Disposed += new EventHandler(this.BEoptEfficiencyCostsGridControl_Disposed);
            this.Name = "BEoptEfficiencyCostsGridControl";
            this.Size = new Size(600, 150);
            this.ResumeLayout(false);
        }
    }    
}
