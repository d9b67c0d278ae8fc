/*
 * Draws the vertical axis of a chart as a column of right-aligned labels: one underlined header
 * with an expand/collapse box per visible group, followed by that group's visible categories. Each
 * rebuild first runs UpdateVisibleCategories to decide which groups and categories appear.
 * CalcAxisTextWidth then sizes the control to the widest label in the whole project, and
 * InitializeAxisColumn stacks one ChartCell per label into ViewAxis, starting at the current
 * scroll offset. OnPaint and ExportImage both draw those cells through DrawAxis. A left click on a
 * header flips that group's entry in the project-wide ExpandedNodes list, saves it and asks the
 * parent controls to lay out again, while a right click opens the parent's context menu.
 */
namespace MELTEBEX.BEopt.UICS
{
    public class BEoptYAxis : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Null until InitializeView runs. While it is null, OnPaint draws nothing and LayoutView
        /// skips recomputing the categories and the width.
        /// </summary>
        private MELTEBEX.BEopt.ObjLibCS.BEoptCase _beoptCase;
        /// <summary>
        /// Maps each group to the categories shown under it; a group kept with an empty list is
        /// drawn as a collapsed header.
        /// </summary>
        private System.Collections.Generic.IDictionary<MELTEBEX.BEopt.ObjLibCS.Group, System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.Category>> _visibleCategories;
        private readonly ViewAxis _viewAxis = new ViewAxis();
        /// <summary>
        /// Together with _bmpBuffer, holds the Graphics and bitmap from the last ExportImage call.
        /// </summary>
        private System.Drawing.Graphics _drawBuffer;
        private System.Drawing.Bitmap _bmpBuffer;
        /// <summary>
        /// Y position where the next cell is placed. It is reset to _lastAutoScrollY before each
        /// rebuild and advanced by AddCell.
        /// </summary>
        private int _movingTop;
        private const int _LEFT_MARGIN = 5;
        private const int _RIGHT_MARGIN = 5;
        private const int _RIGHT_PADDING = 10;
        private const int _ROW_DIVIDING_LINE_WIDTH = 1;
        /// <summary>
        /// Width of the widest label in the project plus the left margin, right margin and right
        /// padding (5 + 5 + 10); it becomes the control width.
        /// </summary>
        private float _maxTextWidth;
        /// <summary>
        /// Sum of all vertical offsets passed to UpdatePositions since the last ResetPositions.
        /// Rebuilt cells start here so they line up with the scrolled grid.
        /// </summary>
        private int _lastAutoScrollY;
        public BEoptYAxis()
        {
            InitializeComponent();
            try
            {
                // The click handler is attached only at run time, so the designer surface does not
                // react to clicks.
                if (System.ComponentModel.LicenseManager.UsageMode != System.ComponentModel.LicenseUsageMode.Designtime)
                {
                    MouseClick += new System.Windows.Forms.MouseEventHandler(BEoptYAxis_MouseClick);
                }
            }
            catch (System.Exception ex)
            {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(ex);
            }
        }
        private void BEoptYAxis_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                MELTEBEX.BEopt.BEoptCommon.UIEventLogger.LogUIEvent("sender: " + MELTEBEX.BEopt.BEoptCommon.CommonMethods.ToBEoptString(sender) + MELTEBEX.BEopt.BEoptCommon.CommonMethods.ToBEoptString(e));
                // The parent is cast to BEoptEfficiencyCostsChartControl; under any other parent
                // the cast throws and the catch below shows the error.
                if (e.Button == System.Windows.Forms.MouseButtons.Right)
                {
                    ((BEoptEfficiencyCostsChartControl)this.Parent).ShowContextMenu(this, e.X, e.Y);
                    return;
                }
                if (e.Button == System.Windows.Forms.MouseButtons.Left)
                {
                    {
                        // Only header cells respond to a left click, and the first header whose
                        // hit area contains the point is toggled.
                        int cell_index_loopTo = _viewAxis.Cells.Count - 1;
                        for (int cell_index = 0; cell_index <= cell_index_loopTo; ++cell_index)
                        {
                            if (_viewAxis.Cells[cell_index].IsHeader)
                            {
                                System.Drawing.Point pt = GetLeftPoint(cell_index);
                                // pt is where the label ends on the right. The hit area therefore
                                // runs from the label's width left of pt to the expand box within
                                // _RIGHT_PADDING to its right, and from just below the cell top to
                                // its bottom. For a label 90 wide, pt at (105, 40) and a height of
                                // 15, clicks with X from 15 to 115 and Y from 41 to 55 toggle the
                                // group.
                                if (e.X >= pt.X - _viewAxis.Cells[cell_index].Bounds.Width && e.X <= pt.X + _RIGHT_PADDING && e.Y > pt.Y)
                                {
                                    if (e.Y <= pt.Y + _viewAxis.Cells[cell_index].Bounds.Height)
                                    {
                                        // Value holds the group name as it was measured and drawn;
                                        // ToggleGroup doubles any ampersand before the lookup.
                                        ToggleGroup(_viewAxis.Cells[cell_index].Value.ToString());
                                        return;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Sets the control's top edge, its width from _maxTextWidth and its height from the grid,
        /// then rebuilds the cells. Without a case, the previous category map and width are reused.
        /// </summary>
        internal void LayoutView(int top, int grid_height)
        {
            System.Drawing.Graphics g = CreateGraphics();
            if (!(_beoptCase is null))
            {
                UpdateVisibleCategories();
                CalcAxisTextWidth(g);
            }

            Top = top;
            Width = (int)System.Math.Round(_maxTextWidth, System.MidpointRounding.AwayFromZero);
            Height = grid_height;
            // Restarts stacking at the current scroll offset, so cells rebuilt after scrolling
            // stay aligned with the grid rows.
            _movingTop = _lastAutoScrollY;
            InitializeAxisColumn(g);
            Invalidate();
        }

        /// <summary>
        /// Stores the case that OnPaint, DrawAxis and UpdateVisibleCategories read, so it must run
        /// before the axis can draw.
        /// </summary>
        internal void InitializeView(MELTEBEX.BEopt.ObjLibCS.BEoptCase beoptCase)
        {
            _beoptCase = beoptCase;
            _movingTop = _lastAutoScrollY;
            System.Drawing.Graphics g = CreateGraphics();
            UpdateVisibleCategories();
            CalcAxisTextWidth(g);
            InitializeAxisColumn(g);
            Invalidate();
        }

        /// <summary>
        /// Runs the same rebuild as InitializeView for the stored case. UpdateVisibleCategories
        /// dereferences _beoptCase, so InitializeView must have run first.
        /// </summary>
        internal void UpdateView()
        {
            _movingTop = _lastAutoScrollY;
            System.Drawing.Graphics g = CreateGraphics();
            UpdateVisibleCategories();
            CalcAxisTextWidth(g);
            InitializeAxisColumn(g);
            Invalidate();
        }

        /// <summary>
        /// Measures every group and category in the project, not only the visible ones, so the axis
        /// width stays the same when groups collapse or categories are hidden.
        /// </summary>
        private void CalcAxisTextWidth(System.Drawing.Graphics g)
        {
            _maxTextWidth = 0f;
            foreach (MELTEBEX.BEopt.ObjLibCS.Group grp in MELTEBEX.BEopt.ObjLibCS.BEoptProject.Groups)
            {
                MeasureText(g, grp.Name);
                foreach (MELTEBEX.BEopt.ObjLibCS.Category cat in grp.Categories)
                {
                    MeasureText(g, cat.Name);
                }
            }
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);
            try
            {
                if (!(_beoptCase is null))
                {
                    DrawAxis(e.Graphics);
                }
            }
            catch (System.Exception ex)
            {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(ex);
            }
        }

        internal ViewAxis ViewAxis => _viewAxis;

        /// <summary>
        /// Rebuilds the cell list from the category map: one header cell per group, then one cell
        /// per category with at least one selected option in the first design, which requires the
        /// case to have a design. The axis bounds start at the left margin and the scroll offset,
        /// are _maxTextWidth wide and are as tall as the stacked cells; for example, three cells 15
        /// high give 3 × 16 = 48.
        /// </summary>
        private void InitializeAxisColumn(System.Drawing.Graphics g)
        {
            _viewAxis.Cells.Clear();
            // Before any case is loaded the map is null, so the axis is left empty and keeps its
            // previous bounds.
            if (_visibleCategories is null)
            {
                return;
            }
            foreach (MELTEBEX.BEopt.ObjLibCS.Group grp in _visibleCategories.Keys)
            {
                AddCell(g, grp, grp.Name, true);
                foreach (MELTEBEX.BEopt.ObjLibCS.Category cat in _visibleCategories[grp])
                {
                    if (cat.SelectedOptionsForCategory(_beoptCase.Designs[0]).Count > 0 && _visibleCategories[grp].Contains(cat))
                    {
                        AddCell(g, cat, cat.Name, false);
                    }
                }
            }
            _viewAxis.Bounds = new System.Drawing.Rectangle(_LEFT_MARGIN, _lastAutoScrollY, (int)System.Math.Round(_maxTextWidth, System.MidpointRounding.AwayFromZero), _movingTop - _lastAutoScrollY);
        }

        private void MeasureText(System.Drawing.Graphics g, string name)
        {
            System.Drawing.SizeF sz = g.MeasureString(name, Font);
            // The 5 + 5 + 10 equals _LEFT_MARGIN plus _RIGHT_MARGIN plus _RIGHT_PADDING, so a
            // label measured at 100.4 wide gives 120.4.
            if ((sz.Width + 5 + 5 + 10) > _maxTextWidth)
            {
                _maxTextWidth = sz.Width + 5 + 5 + 10;
            }
        }

        private void AddCell(System.Drawing.Graphics g, object catgroup, string name, bool isHeader)
        {
            var cell = new ChartCell();
            System.Drawing.SizeF sz = g.MeasureString(name, Font);
            cell.TextWidth = (int)System.Math.Round(sz.Width, System.MidpointRounding.AwayFromZero);
            cell.Value = name;
            cell.IsHeader = isHeader;
            // Every cell starts at the left margin, and its size is the measured text size
            // converted to integers.
            cell.Bounds = new System.Drawing.Rectangle(new System.Drawing.Point(_LEFT_MARGIN, _movingTop), sz.ToSize());
            // The next cell goes directly below, with one pixel left for the dividing line. The
            // height is truncated first, so a height of 15.7 advances by 15 + 1 = 16.
            _movingTop += (int)sz.Height + _ROW_DIVIDING_LINE_WIDTH;
            // Tag keeps the Group or Category object behind the label.
            cell.Tag = catgroup;
            _viewAxis.Cells.Add(cell);
        }

        /// <summary>
        /// Shifts the cells by the offset right away and also records its Y part, so the next
        /// rebuild starts from the same scrolled position.
        /// </summary>
        public void UpdatePositions(System.Drawing.Point autoScrollPosition)
        {
            _lastAutoScrollY += autoScrollPosition.Y;
            _viewAxis.UpdatePositions(autoScrollPosition);
            Invalidate();
        }
        /// <summary>
        /// Only zeroes the stored offset; the cells move back at the next rebuild.
        /// </summary>
        public void ResetPositions()
        {
            _lastAutoScrollY = 0;
        }

        /// <summary>
        /// Draws the axis onto a new white bitmap sized to the axis bounds, using the cells'
        /// current positions. A zero width or height makes the Bitmap constructor throw
        /// ArgumentException. The bitmap is also kept in _bmpBuffer.
        /// </summary>
        internal System.Drawing.Bitmap ExportImage()
        {
            int width = _viewAxis.Bounds.Width;
            int height = _viewAxis.Bounds.Height;
            _bmpBuffer = new System.Drawing.Bitmap(width, height);
            _drawBuffer = System.Drawing.Graphics.FromImage(_bmpBuffer);
            _drawBuffer.Clear(System.Drawing.Color.White);
            DrawAxis(_drawBuffer);
            return _bmpBuffer;
        }

        /// <summary>
        /// Draws each cell's label right-aligned so that it ends at GetLeftPoint. In
        /// show-differences-only mode headers get a dotted line like categories, because groups are
        /// not collapsed in that mode. Otherwise they get an 8-pixel box with a minus sign, which
        /// becomes a plus when the group is missing from ExpandedNodes.
        /// </summary>
        private void DrawAxis(System.Drawing.Graphics g)
        {
            var textFormat = new System.Drawing.StringFormat { Alignment = System.Drawing.StringAlignment.Far };
            var dashPen = new System.Drawing.Pen(System.Drawing.Brushes.Black)
            {
                DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            };
            {
                int cell_loopTo = _viewAxis.Cells.Count - 1;
                for (int cell = 0; cell <= cell_loopTo; ++cell)
                {
                    System.Drawing.Point pt = GetLeftPoint(cell);
                    if (_viewAxis.Cells[cell].IsHeader)
                    {
                        int symbol_size = 8;
                        int offset_x = (_RIGHT_PADDING - symbol_size) / 2;
                        // Centres the 8-pixel box within the padding and the row; with a padding
                        // of 10 and a row 15 high, the offsets are 1 and 3.
                        int offset_y = (_viewAxis.Cells[cell].Bounds.Height - symbol_size) / 2;
                        var fnt = new System.Drawing.Font(Font, System.Drawing.FontStyle.Underline);
                        g.DrawString(_viewAxis.Cells[cell].Value .ToString(), fnt, System.Drawing.Brushes.Black, pt, textFormat);
                        if (_beoptCase.OptionsShowDifferencesOnly)
                        {
                            g.DrawLine(dashPen, pt.X + 5, pt.Y, pt.X + 5, pt.Y + _viewAxis.Cells[cell].Bounds.Height);
                        }
                        else
                        {
                            g.FillRectangle(System.Drawing.Brushes.WhiteSmoke, pt.X + offset_x, pt.Y + offset_y, symbol_size, symbol_size);
                            g.DrawRectangle(System.Drawing.Pens.Black, pt.X + offset_x, pt.Y + offset_y, symbol_size, symbol_size);
                            g.DrawLine(System.Drawing.Pens.Black, pt.X + offset_x + 2, pt.Y + offset_y + symbol_size / 2, pt.X + offset_x + symbol_size - 2, pt.Y + offset_y + symbol_size / 2);
                            // ExpandedNodes stores names with each ampersand doubled, so the
                            // lookup doubles them too. A group missing from the list is collapsed
                            // and gets the vertical stroke.
                            if (!MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Contains(_viewAxis.Cells[cell].Value.ToString().Replace("&", "&&")))
                            {
                                g.DrawLine(System.Drawing.Pens.Black, pt.X + offset_x + symbol_size / 2, pt.Y + offset_y + 2, pt.X + offset_x + symbol_size / 2, pt.Y + offset_y + symbol_size - 2); // Vertical line of "+"
                            }
                        }
                    }
                    else
                    {
                        g.DrawString(_viewAxis.Cells[cell].Value.ToString(), Font, System.Drawing.Brushes.Black, pt, textFormat);
                        g.DrawLine(dashPen, pt.X + 5, pt.Y, pt.X + 5, pt.Y + _viewAxis.Cells[cell].Bounds.Height);
                    }
                }
            }
        }
        /// <summary>
        /// Returns the point where a cell's label ends: the cell's left edge plus the axis right
        /// edge minus 25 (two paddings and 5). With the axis at X 5 and 120 wide and a cell at X 5,
        /// this gives 5 + 115 − 5 − 10 = 105, at the cell's Y.
        /// </summary>
        private System.Drawing.Point GetLeftPoint(int cell)
        {
            return new System.Drawing.Point(_viewAxis.Cells[cell].Bounds.Left + (_viewAxis.Bounds.Right - _RIGHT_PADDING)-5 - _RIGHT_PADDING, _viewAxis.Cells[cell].Bounds.Y);
        }
        /// <summary>
        /// Rebuilds the group-to-categories map in stages. It starts with every project group
        /// mapped to an empty list and adds the case's visible categories. It then drops categories
        /// where OnlyNoneOptionSelected holds for every design, and in show-differences-only mode
        /// drops categories whose option is the same at all selected output points. Finally it
        /// drops groups left empty and, outside that mode, empties the lists of groups not in
        /// ExpandedNodes.
        /// </summary>
        private void UpdateVisibleCategories()
        {
            if (_visibleCategories is null)
            {
                _visibleCategories = new System.Collections.Generic.Dictionary<MELTEBEX.BEopt.ObjLibCS.Group, System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.Category>>();
            }
            _visibleCategories.Clear();
            foreach (MELTEBEX.BEopt.ObjLibCS.Group g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.Groups)
            {
                _visibleCategories.Add(g, new System.Collections.Generic.List<MELTEBEX.BEopt.ObjLibCS.Category>());
            }
            foreach (MELTEBEX.BEopt.ObjLibCS.Category c in _beoptCase.VisibleCategories)
            {
                // A category whose group is not among the project groups throws
                // KeyNotFoundException here.
                _visibleCategories[c.Group].Add(c);
            }
            // Remove default categories
            var defaultCategories = new System.Collections.Generic.List<MELTEBEX.BEopt.ObjLibCS.Category>();
            foreach (MELTEBEX.BEopt.ObjLibCS.Group g in _visibleCategories.Keys)
            {
                foreach (MELTEBEX.BEopt.ObjLibCS.Category c in _visibleCategories[g])
                {
                    // Only categories with ProvideTypes can be dropped here. With no designs at
                    // all, the flag stays true, so every such category is dropped.
                    if (c.ProvideTypes.Count > 0)
                    {
                        bool OnlyDefaultSelected = true;
                        foreach (MELTEBEX.BEopt.ObjLibCS.BEoptDesign design in _beoptCase.Designs)
                        {
                            if (!c.OnlyNoneOptionSelected(design))
                            {
                                OnlyDefaultSelected = false;
                            }
                        }
                        if (OnlyDefaultSelected)
                        {
                            defaultCategories.Add(c);
                        }
                    }
                }
            }
            // Removal runs after the scan because removing from a list while a foreach enumerates
            // it throws InvalidOperationException.
            foreach (MELTEBEX.BEopt.ObjLibCS.Category c in defaultCategories)
            {
                foreach (MELTEBEX.BEopt.ObjLibCS.Group g in _visibleCategories.Keys)
                {
                    if (_visibleCategories[g].Contains(c))
                    {
                        _visibleCategories[g].Remove(c);
                    }
                }
            }
            if (_beoptCase.OptionsShowDifferencesOnly)
            {
                foreach (MELTEBEX.BEopt.ObjLibCS.Category c in MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories)
                {
                    bool matches = true;
                    foreach (MELTEBEX.BEopt.ObjLibCS.OutputPoint selectedOutputPoint in _beoptCase.SelectedAndAutoSelectedOutputPoints)
                    {
                        // Options are compared by reference against the first selected output
                        // point, so at least one selected point is required. If the selected and
                        // auto-selected list is empty, every category matches and is removed.
                        if (ReferenceEquals(selectedOutputPoint.OutputPointOptionInCategory(c.ID).Option, _beoptCase.SelectedOutputPoints[0].OutputPointOptionInCategory(c.ID).Option) == false)
                        {
                            matches = false;
                            break;
                        }
                    }
                    // Remove category if all matches
                    if (matches && _visibleCategories.ContainsKey(c.Group))
                    {
                        _visibleCategories[c.Group].Remove(c);
                    }
                }
            }
            // Remove groups with no visible categories
            foreach (MELTEBEX.BEopt.ObjLibCS.Group grp in MELTEBEX.BEopt.ObjLibCS.BEoptProject.Groups)
            {
                // Looping over the project's groups rather than the map's keys lets groups be
                // removed from the map without breaking the enumeration.
                if (_visibleCategories.Keys.Contains(grp) && _visibleCategories[grp].Count == 0)
                {
                    _visibleCategories.Remove(grp);
                }
            }

            // Collapsing applies only outside show-differences-only mode. A collapsed group keeps
            // its key with an empty list, so its header is still drawn.
            if (!_beoptCase.OptionsShowDifferencesOnly)
            {
                foreach (MELTEBEX.BEopt.ObjLibCS.Group grp in _visibleCategories.Keys)
                {
                    bool remove_it = true;
                    // Update expanded/collapsed state
                    foreach (string str in MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes)
                    {
                        if (grp.Name.Replace("&", "&&") == str)
                        {
                            remove_it = false;
                        }
                    }
                    if (remove_it)
                    {
                        // Clearing a list value does not change the dictionary itself, so this is
                        // allowed inside the foreach over Keys.
                        _visibleCategories[grp].Clear();
                    }
                }
            }
        }
        /// <summary>
        /// Adds or removes the doubled-ampersand form of the name, so successive clicks alternate
        /// between expanded and collapsed.
        /// </summary>
        private void ToggleGroup(string groupName)
        {
            if (MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Contains(groupName.Replace("&", "&&")))
            {
                MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Remove(groupName.Replace("&", "&&"));
            }
            else
            {
                MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Add(groupName.Replace("&", "&&"));
            }
            FinalizeCollapseExpand();
        }
        public void ExpandAll()
        {
            foreach (MELTEBEX.BEopt.ObjLibCS.Group grp in MELTEBEX.BEopt.ObjLibCS.BEoptProject.Groups)
            {
                if (!MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Contains(grp.Name.Replace("&", "&&")))
                {
                    MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Add(grp.Name.Replace("&", "&&"));
                }
            }
            FinalizeCollapseExpand();
        }
        /// <summary>
        /// Empties ExpandedNodes, which collapses every group.
        /// </summary>
        public void CollapseAll()
        {
            MELTEBEX.BEopt.ObjLibCS.BEoptProject.ExpandedNodes.Clear();
            FinalizeCollapseExpand();
        }
        /// <summary>
        /// Saves the expanded state, recomputes the visible categories and asks the grandparent
        /// DefaultChartView to lay out again. The casts require the parent to be a
        /// BEoptEfficiencyCostsChartControl inside a DefaultChartView. When the axis content is
        /// shorter than this control, the parent's scrollbar is reset.
        /// </summary>
        private void FinalizeCollapseExpand()
        {
            MELTEBEX.BEopt.ObjLibCS.BEoptProject.SaveExpandedNodeState();
            UpdateVisibleCategories();
            var bar = (BEoptEfficiencyCostsChartControl)this.Parent;
            ((DefaultChartView)bar.Parent).LayoutSubViews(true, false, false);
            if (_viewAxis.Bounds.Height < Height)
            {
                bar.ResetScrollbar();
            }
        }
        /// <summary>
        /// Clearing the case makes any later OnPaint skip drawing.
        /// </summary>
        private void BEoptYAxis_Disposed(object sender, System.EventArgs e)
        {
            _beoptCase = null;
        }

        // UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer.
        private System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer.
        // It can be modified using the Windows Form Designer.
        // Do not modify it using the code editor.
        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;

            BackColor = System.Drawing.Color.White;
            DoubleBuffered = true;
            Disposed += BEoptYAxis_Disposed;

            Name = "BEoptYAxis";
            Size = new System.Drawing.Size(200, 335);
            ResumeLayout(false);
        }
    }
    /// <summary>
    /// Holds the axis cells and the rectangle around them, and moves both by the same scroll
    /// offset.
    /// </summary>
    internal class ViewAxis
    {
        private System.Drawing.Rectangle _bounds;
        private readonly System.Collections.Generic.List<ChartCell> _cells = new System.Collections.Generic.List<ChartCell>();

        internal System.Drawing.Rectangle Bounds
        {
            get
            {
                return _bounds;
            }
            set
            {
                _bounds = value;
            }
        }

        internal System.Collections.Generic.List<ChartCell> Cells => _cells;

        /// <summary>
        /// Adds the offset to the bounds and to every cell, keeping their sizes. The shift is
        /// relative, so repeated calls accumulate.
        /// </summary>
        internal void UpdatePositions(System.Drawing.Point autoScrollPosition)
        {
            _bounds = new System.Drawing.Rectangle(_bounds.X + autoScrollPosition.X, _bounds.Y + autoScrollPosition.Y, _bounds.Width, _bounds.Height);
            {
                int row_loopTo = _cells.Count - 1;
                for (int row = 0; row <= row_loopTo; ++row)
                {
                    _cells[row].Bounds = new System.Drawing.Rectangle(_cells[row].Bounds.X + autoScrollPosition.X, _cells[row].Bounds.Y + autoScrollPosition.Y, _cells[row].Bounds.Width, _cells[row].Bounds.Height);
                }
            }
        }
    }
}
