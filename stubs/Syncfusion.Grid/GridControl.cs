// Stand-in for the Syncfusion Windows Forms grid: the grid control (cells, sizes, selection, painting, mouse).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridRowColSizes
    {
        readonly GridControlBase grid;
        readonly bool cols;
        readonly int standard;
        readonly Dictionary<int, int> sizes = new Dictionary<int, int>();

        internal GridRowColSizes(GridControlBase g, bool columns, int size) { grid = g; cols = columns; standard = size; }
        internal int this[int i] => sizes.TryGetValue(i, out var s) ? s : standard;
        internal void Reset() => sizes.Clear();

        public void SetSize(int index, int size) { sizes[index] = size; grid.UpdateScroll(); }
        public void AddRange(GridColWidth[] items) { foreach (var x in items) SetSize(x.Index, x.Width); }
        public void AddRange(GridRowHeight[] items) { foreach (var x in items) SetSize(x.Index, x.Height); }

        // Sizes each column (or row) of the range to the largest preferred size of its cells.
        public void ResizeToFit(GridRangeInfo range)
        {
            using (var g = grid.CreateGraphics())
            {
                int end = cols ? Math.Min(range.Right, grid.ColCount) : Math.Min(range.Bottom, grid.RowCount);
                for (int i = cols ? range.Left : range.Top; i <= end; i++)
                {
                    int best = 0;
                    for (int j = 0, n = cols ? grid.RowCount : grid.ColCount; j <= n; j++)
                    {
                        var sz = cols ? grid.PreferredSize(g, j, i, GridQueryBounds.Width) : grid.PreferredSize(g, i, j, GridQueryBounds.Height);
                        best = Math.Max(best, cols ? sz.Width : sz.Height);
                    }
                    sizes[i] = best;
                }
            }
            grid.UpdateScroll();
        }
    }

    public class GridModelSelections
    {
        readonly GridControlBase grid;
        internal readonly List<GridRangeInfo> List = new List<GridRangeInfo>();
        internal GridModelSelections(GridControlBase g) { grid = g; }

        public GridRangeInfoList Ranges => new GridRangeInfoList(List);
        public void Add(GridRangeInfo range) { if (!List.Contains(range)) List.Add(range); grid.Redraw(); }
        public void Remove(GridRangeInfo range) { List.Remove(range); grid.Redraw(); }
        public void Clear() { List.Clear(); grid.Redraw(); }

        // Whole selected rows; cell ranges count as their rows unless rowsOnly, and with nothing
        // selected the current cell's row counts if considerCurrentCell.
        public GridRangeInfoList GetSelectedRows(bool rowsOnly, bool considerCurrentCell)
        {
            var rows = List.Where(x => x.IsRows || !rowsOnly && x.IsCells).Select(x => GridRangeInfo.Rows(x.Top, x.Bottom)).ToList();
            if (rows.Count == 0 && considerCurrentCell && grid.CurrentCell.RowIndex >= 0) rows.Add(GridRangeInfo.Row(grid.CurrentCell.RowIndex));
            return new GridRangeInfoList(rows);
        }
    }

    // Row 0 holds the column headers and column 0 the row headers; RowCount and ColCount count the cells after them.
    public class GridControlBase : ScrollableControl
    {
        readonly Dictionary<(int, int), GridStyleInfo> cells = new Dictionary<(int, int), GridStyleInfo>();
        readonly Dictionary<GridCellModelBase, GridCellRendererBase> renderers = new Dictionary<GridCellModelBase, GridCellRendererBase>();
        int rowCount, colCount, suspend, anchorRow = -1, anchorCol = -1;
        internal (GridCellButton, int, int) Hover, Pushed;

        public GridControlBase()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint
                | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            AutoScroll = true;
            Model = new GridModel(this);
            CellModels = new GridCellModelCollection(Model);
            Selections = new GridModelSelections(this);
            CurrentCell = new GridCurrentCell(this);
            ColWidths = new GridRowColSizes(this, true, 65);
            RowHeights = new GridRowColSizes(this, false, 20);
        }

        public event GridPrepareViewStyleInfoEventHandler PrepareViewStyleInfo;
        public event GridSelectionChangingEventHandler SelectionChanging;
        public event GridSelectionChangedEventHandler SelectionChanged;
        public event GridCellButtonClickedEventHandler CellButtonClicked;
        public event GridCellClickEventHandler CellClick;
        public event GridCurrentCellActivatingEventHandler CurrentCellActivating;
        public event EventHandler CurrentCellActivated;
        public event CancelEventHandler CurrentCellChanging;
        public event EventHandler CurrentCellChanged;
        public event EventHandler CurrentCellEditingComplete;

        public GridModel Model { get; }
        public GridCellModelCollection CellModels { get; }
        public GridModelSelections Selections { get; }
        public GridCurrentCell CurrentCell { get; }
        public GridRowColSizes ColWidths { get; }
        public GridRowColSizes RowHeights { get; }
        public GridRowColSizes ColWidthEntries => ColWidths;
        public GridRowColSizes RowHeightEntries => RowHeights;
        public GridBaseStylesMap BaseStylesMap { get; } = new GridBaseStylesMap();
        public GridProperties Properties { get; } = new GridProperties();
        public int RowCount { get => rowCount; set { rowCount = value; UpdateScroll(); } }
        public int ColCount { get => colCount; set { colCount = value; UpdateScroll(); } }
        public GridSelectionFlags AllowSelection { get; set; } = GridSelectionFlags.Row | GridSelectionFlags.Cell | GridSelectionFlags.Multiple | GridSelectionFlags.Shift;
        public GridControllerOptions ControllerOptions { get; set; } = GridControllerOptions.ClickCells | GridControllerOptions.SelectCells;
        public SelectionMode ListBoxSelectionMode { get; set; } = SelectionMode.MultiExtended;
        public Color AlphaBlendSelectionColor { get; set; } = Color.FromArgb(64, SystemColors.Highlight);
        public Color GridLineColor { get; set; } = SystemColors.ControlDark;
        public GridBorderStyle DefaultGridBorderStyle { get; set; } = GridBorderStyle.Solid;
        public BorderStyle BorderStyle { get; set; }
        public bool NumberedColHeaders { get; set; } = true;
        public bool NumberedRowHeaders { get; set; } = true;
        public bool ShowDisabledGridAsGray { get; set; }
        // Kept for the designer; this grid draws and scrolls one way whatever they hold.
        public GridVisualStyles GridVisualStyles { get; set; }
        public bool HorizontalThumbTrack { get; set; }
        public bool VerticalThumbTrack { get; set; }
        /// <summary>
        /// Only stored. This grid cannot resize rows or columns by dragging their edges, and it has
        /// no resize cursor. In Syncfusion, this property sets how the user may resize rows by
        /// dragging.
        /// </summary>
        public GridResizeCellsBehavior ResizeRowsBehavior { get; set; }
        public GridSerializeCellsBehavior SerializeCellsBehavior { get; set; }
        public bool SmartSizeBox { get; set; }
        public bool ThemesEnabled { get; set; }
        public bool UseRightToLeftCompatibleTextBox { get; set; }

        // The cell's own style; changes to it repaint the grid.
        public GridStyleInfo this[int rowIndex, int colIndex]
        {
            get
            {
                if (!cells.TryGetValue((rowIndex, colIndex), out var s)) cells[(rowIndex, colIndex)] = s = new GridStyleInfo { Changed = Redraw };
                return s;
            }
        }

        public void Clear(bool clearSizes)
        {
            CurrentCell.Deactivate(true);
            cells.Clear();
            Selections.List.Clear();
            if (clearSizes) { ColWidths.Reset(); RowHeights.Reset(); }
            UpdateScroll();
        }

        public void SuspendInvalidate() => suspend++;
        public void ResumeInvalidate() { if (--suspend <= 0) { suspend = 0; Invalidate(); } }
        internal void Redraw() { if (suspend == 0) Invalidate(); }

        internal void UpdateScroll()
        {
            int w = 0, h = 0;
            for (int c = 0; c <= colCount; c++) w += ColWidths[c];
            for (int r = 0; r <= rowCount; r++) h += RowHeights[r];
            AutoScrollMinSize = new Size(w, h);
            Redraw();
        }

        /// <summary>
        /// Every cell is offset by the scroll position, header row and header column included, so
        /// the headers scroll out of view. Syncfusion keeps the header row and header column fixed
        /// while the cells scroll.
        /// </summary>
        internal Rectangle CellRect(int r, int c)
        {
            int x = AutoScrollPosition.X, y = AutoScrollPosition.Y;
            for (int i = 0; i < c; i++) x += ColWidths[i];
            for (int i = 0; i < r; i++) y += RowHeights[i];
            return new Rectangle(x, y, ColWidths[c], RowHeights[r]);
        }

        internal bool HitTest(Point p, out int row, out int col)
        {
            row = col = -1;
            for (int r = 0, y = AutoScrollPosition.Y; r <= rowCount && row < 0; y += RowHeights[r++]) if (p.Y >= y && p.Y < y + RowHeights[r]) row = r;
            for (int c = 0, x = AutoScrollPosition.X; c <= colCount && col < 0; x += ColWidths[c++]) if (p.X >= x && p.X < x + ColWidths[c]) col = c;
            return row >= 0 && col >= 0;
        }

        // The cell's style over its base styles, then the column- or row-header style and "Standard".
        GridStyleInfo ComposedStyle(int r, int c)
        {
            var s = new GridStyleInfo();
            var seen = new HashSet<string>();
            void Add(GridStyleInfo x)
            {
                if (x == null) return;
                s.Inherit(x);
                if (x.BaseStyle != null && seen.Add(x.BaseStyle)) Add(BaseStylesMap.Find(x.BaseStyle));
            }
            cells.TryGetValue((r, c), out var own);
            Add(own);
            if (r == 0 || c == 0) Add(BaseStylesMap.Find(r == 0 ? "Column Header" : "Row Header"));
            Add(BaseStylesMap.Find("Standard"));
            return s;
        }

        GridCellRendererBase RendererFor(string cellType)
        {
            var model = CellModels[cellType] ?? CellModels["Static"];
            if (!renderers.TryGetValue(model, out var rend)) renderers[model] = rend = model.CreateRenderer(this);
            return rend;
        }

        public GridCellRendererBase GetCellRenderer(int rowIndex, int colIndex) => RendererFor(ComposedStyle(rowIndex, colIndex).CellType);

        // The style a cell is drawn with: composed, then adjusted by its renderer and PrepareViewStyleInfo handlers.
        internal GridStyleInfo ViewStyle(int r, int c, out GridCellRendererBase rend)
        {
            var s = ComposedStyle(r, c);
            rend = RendererFor(s.CellType);
            var e = new GridPrepareViewStyleInfoEventArgs(r, c, s);
            rend.OnPrepareViewStyleInfo(e);
            PrepareViewStyleInfo?.Invoke(this, e);
            return s;
        }

        internal Size PreferredSize(Graphics g, int r, int c, GridQueryBounds qb)
        {
            var s = ViewStyle(r, c, out var rend);
            var m = s.TextMargins;
            var sz = rend.Model.QueryPreferredClientSize(g, r, c, s, qb);
            return new Size(sz.Width + m.Left + m.Right + 4, sz.Height + m.Top + m.Bottom + 4);
        }

        /// <summary>
        /// Buttons show only when the style says ShowCurrentRow and the cell is on the current row.
        /// Any other value hides them here, Show included. In Syncfusion, Show displays the buttons
        /// in every cell.
        /// </summary>
        internal bool ButtonsShown(int r, GridStyleInfo s) => s.ShowButtons == GridShowButtons.ShowCurrentRow && r == CurrentCell.RowIndex;

        // The shown cell button under p, if any, with its cell.
        GridCellButton ButtonAt(Point p, out int r, out int c, out bool clickable)
        {
            clickable = false;
            if (!HitTest(p, out r, out c)) return null;
            var s = ViewStyle(r, c, out var rend);
            rend.Layout(r, c, s, CellRect(r, c), out var bb);
            clickable = s.Clickable;
            for (int i = 0; i < bb.Length; i++) if (bb[i].Contains(p)) return rend.Buttons[i];
            return null;
        }

        internal void RaiseActivating(GridCurrentCellActivatingEventArgs e) => CurrentCellActivating?.Invoke(this, e);
        internal void RaiseActivated() => CurrentCellActivated?.Invoke(this, EventArgs.Empty);
        internal void RaiseChanging(CancelEventArgs e) => CurrentCellChanging?.Invoke(this, e);
        internal void RaiseChanged() => CurrentCellChanged?.Invoke(this, EventArgs.Empty);
        internal void RaiseEditingComplete() => CurrentCellEditingComplete?.Invoke(this, EventArgs.Empty);
        internal void RaiseKey(KeyEventArgs e, bool down) { if (down) OnKeyDown(e); else OnKeyUp(e); }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            using (var b = new SolidBrush(Properties.BackgroundColor)) g.FillRectangle(b, ClientRectangle);
            for (int r = 0, y = AutoScrollPosition.Y; r <= rowCount && y < ClientSize.Height; y += RowHeights[r++])
            {
                for (int c = 0, x = AutoScrollPosition.X; c <= colCount && x < ClientSize.Width; x += ColWidths[c++])
                {
                    var rect = new Rectangle(x, y, ColWidths[c], RowHeights[r]);
                    if (!rect.IntersectsWith(e.ClipRectangle)) continue;
                    var s = ViewStyle(r, c, out var rend);
                    rend.Draw(g, rect, r, c, s);
                }
            }
            if ((AllowSelection & GridSelectionFlags.AlphaBlend) != 0)
                using (var b = new SolidBrush(AlphaBlendSelectionColor))
                    foreach (var rg in Selections.List)
                    {
                        int t = Math.Max(rg.Top, 0), l = Math.Max(rg.Left, 0), bo = Math.Min(rg.Bottom, rowCount), ri = Math.Min(rg.Right, colCount);
                        if (bo >= t && ri >= l) g.FillRectangle(b, Rectangle.Union(CellRect(t, l), CellRect(bo, ri)));
                    }
            if (BorderStyle != BorderStyle.None) ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid);
            base.OnPaint(e);
        }

        // A click ends the edit of another cell, selects (SelectionChanging/Changed, reason MouseClick),
        // raises CellClick (then SelectionChanged, reason CellClick, if the click changed the selection),
        // moves the current cell and presses a cell button under the pointer.
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!HitTest(e.Location, out int r, out int c)) return;
            if (CurrentCell.IsEditing && !CurrentCell.HasCurrentCellAt(r, c)) CurrentCell.Deactivate(false);
            var before = Selections.Ranges;
            if ((ControllerOptions & GridControllerOptions.SelectCells) != 0) SelectByMouse(r, c, e.Button);
            if ((ControllerOptions & GridControllerOptions.ClickCells) != 0)
            {
                var ce = new GridCellClickEventArgs(r, c, e);
                CellClick?.Invoke(this, ce);
                if (!ce.Cancel && Selections.Ranges.Info != before.Info)
                    SelectionChanged?.Invoke(this, new GridSelectionChangedEventArgs(GridRangeInfo.Cell(r, c), before, GridSelectionReason.CellClick));
            }
            if (e.Button != MouseButtons.Left) return;
            CurrentCell.MoveTo(r, c, GridSetCurrentCellOptions.ExpandSelectionToCell, true);
            var btn = ButtonAt(e.Location, out r, out c, out bool clickable);
            if (btn != null && clickable) { Pushed = (btn, r, c); Redraw(); }
        }

        void SelectByMouse(int r, int c, MouseButtons button)
        {
            bool rowHeader = c == 0 && (AllowSelection & GridSelectionFlags.Row) != 0;
            if (r <= 0 || (button & Model.Options.SelectCellsMouseButtonsMask) == 0 || ListBoxSelectionMode == SelectionMode.None
                || !rowHeader && (AllowSelection & GridSelectionFlags.Cell) == 0) return;
            bool multi = ListBoxSelectionMode != SelectionMode.One;
            bool extend = multi && (ModifierKeys & Keys.Shift) != 0 && (AllowSelection & GridSelectionFlags.Shift) != 0 && anchorRow > 0;
            bool add = multi && (ModifierKeys & Keys.Control) != 0 && (AllowSelection & GridSelectionFlags.Multiple) != 0;
            int top = extend ? anchorRow : r, left = extend ? anchorCol : c;
            var range = rowHeader ? GridRangeInfo.Rows(top, r) : GridRangeInfo.Cells(top, left, r, c);
            var old = Selections.Ranges;
            var e = new GridSelectionChangingEventArgs(range, GridRangeInfo.Cell(r, c), GridSelectionReason.MouseClick);
            SelectionChanging?.Invoke(this, e);
            if (e.Cancel) return;
            if (!add) Selections.List.Clear();
            Selections.Add(range);
            if (!extend) { anchorRow = r; anchorCol = c; }
            SelectionChanged?.Invoke(this, new GridSelectionChangedEventArgs(range, old, GridSelectionReason.MouseClick));
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            var p = Pushed;
            if (p.Item1 == null) return;
            Pushed = default;
            Redraw();
            if (ButtonAt(e.Location, out int r, out int c, out _) == p.Item1 && (r, c) == (p.Item2, p.Item3))
                CellButtonClicked?.Invoke(this, new GridCellButtonClickedEventArgs(r, c));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var btn = ButtonAt(e.Location, out int r, out int c, out _);
            Cursor = c == 0 && r > 0 ? GridCursors.SelectRowCursor : Cursors.Default;
            var h = btn == null ? default : (btn, r, c);
            if (h != Hover) { Hover = h; Redraw(); }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (Hover.Item1 != null) { Hover = default; Redraw(); }
        }

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            CurrentCell.Deactivate(false);
        }
    }

    public class GridControl : GridControlBase, ISupportInitialize
    {
        public void BeginInit() => SuspendInvalidate();
        public void EndInit() => ResumeInvalidate();
    }
}
