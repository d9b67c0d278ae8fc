// Stand-in for the Syncfusion Windows Forms grid: cell styles, ranges, enums and event arguments.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Syncfusion.Drawing
{
    /// <summary>
    /// Cell styles store only the values set on them, and unset values fall back to a default or to
    /// a base style's value. Alongside them are cell, row and column ranges that compare by value
    /// and test for overlap, and the argument types for grid events. Several enums have fewer
    /// members than Syncfusion's: GridVerticalAlignment, for example, has only Middle here, while
    /// Syncfusion also defines Top and Bottom.
    /// </summary>
    public enum GradientStyle { None }

    public class BrushInfo
    {
        internal readonly Color Color;
        public BrushInfo(Color color) { Color = color; }
        // Without a gradient the back colour fills the cell.
        public BrushInfo(GradientStyle style, Color foreColor, Color backColor) { Color = backColor; }
    }
}

namespace Syncfusion.Windows.Forms
{
    public enum PopupCloseType { Deactivated }
    public enum GridVisualStyles { WindowsClassic }
}

namespace Syncfusion.Windows.Forms.Grid
{
    using Syncfusion.Drawing;

    public enum GridHorizontalAlignment { Left, Center, Right }
    public enum GridVerticalAlignment { Middle }
    public enum GridImageSizeMode { StretchAndCenter }
    public enum GridShowButtons { ShowCurrentRow }
    public enum GridTextAlign { Left }
    public enum GridBorderStyle { None, Solid }
    public enum GridBorderWeight { Thin }
    public enum GridSerializeCellsBehavior { IncludeStyles }
    public enum GridSelectionReason { MouseClick, CellClick, MouseWheelScroll, WindowActivate }
    public enum GridSetCurrentCellOptions { ExpandSelectionToCell }
    public enum GridQueryBounds { Width, Height }
    [Flags] public enum GridSelectionFlags { Row = 1, Cell = 2, Multiple = 4, Shift = 8, Keyboard = 16, AlphaBlend = 32 }
    [Flags] public enum GridControllerOptions { ClickCells = 1, DragSelectRowOrColumn = 2, SelectCells = 4, ResizeCells = 8, DragColumnHeader = 16 }
    [Flags] public enum GridResizeCellsBehavior { ResizeRowsIndividually = 1, FillTableExpand = 2 }

    public class GridFontInfo
    {
        internal readonly Font Font;
        public GridFontInfo(Font font) { Font = font; }
    }

    public class GridMarginsInfo
    {
        internal readonly int Left, Top, Right, Bottom;
        public GridMarginsInfo(int left, int top, int right, int bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
    }

    public class GridBorder
    {
        internal readonly GridBorderStyle Style;
        internal readonly Color Color;
        public GridBorder(GridBorderStyle style) : this(style, Color.Empty, GridBorderWeight.Thin) { }
        /// <summary>
        /// The weight argument is dropped in this stub, unlike Syncfusion's GridBorder, which keeps
        /// it and exposes it as Weight.
        /// </summary>
        public GridBorder(GridBorderStyle style, Color color, GridBorderWeight weight) { Style = style; Color = color; }
    }

    public class GridBordersInfo
    {
        public GridBorder Top { get; set; }
        public GridBorder Bottom { get; set; }
        public GridBorder Left { get; set; }
        public GridBorder Right { get; set; }
        internal void Inherit(GridBordersInfo b)
        {
            Top = Top ?? b.Top; Bottom = Bottom ?? b.Bottom; Left = Left ?? b.Left; Right = Right ?? b.Right;
        }
    }

    // Holds only the values set on it; a cell's view style is the cell's values over those of its base styles.
    public class GridStyleInfo
    {
        readonly Dictionary<string, object> v = new Dictionary<string, object>();
        internal Action Changed;
        T G<T>(T d = default, [CallerMemberName] string k = null) => v.TryGetValue(k, out var o) ? (T)o : d;
        void S(object value, [CallerMemberName] string k = null) { v[k] = value; Changed?.Invoke(); }

        public string Text { get => G(""); set => S(value); }
        public string CellType { get => G("Static"); set => S(value); }
        public string BaseStyle { get => G<string>(); set => S(value); }
        public Color TextColor { get => G(Color.Empty); set => S(value); }
        public GridMarginsInfo TextMargins { get => G(new GridMarginsInfo(0, 0, 0, 0)); set => S(value); }
        public BrushInfo Interior { get => G<BrushInfo>(); set => S(value); }
        public Color BackColor { get => Interior?.Color ?? Color.Empty; set => Interior = new BrushInfo(value); }
        public GridFontInfo Font { get => G<GridFontInfo>(); set => S(value); }
        public object Tag { get => G<object>(); set => S(value); }
        public GridHorizontalAlignment HorizontalAlignment { get => G<GridHorizontalAlignment>(); set => S(value); }
        public GridVerticalAlignment VerticalAlignment { get => G<GridVerticalAlignment>(); set => S(value); }
        public GridTextAlign TextAlign { get => G<GridTextAlign>(); set => S(value); }
        public bool WrapText { get => G(true); set => S(value); }
        public StringCollection ChoiceList { get => G<StringCollection>(); set => S(value); }
        public bool ExclusiveChoiceList { get => G(false); set => S(value); }
        public ImageList ImageList { get => G<ImageList>(); set => S(value); }
        public int ImageIndex { get => G(-1); set => S(value); }
        public GridImageSizeMode ImageSizeMode { get => G<GridImageSizeMode>(); set => S(value); }
        public bool Clickable { get => G(true); set => S(value); }
        public GridShowButtons ShowButtons { get => G<GridShowButtons>(); set => S(value); }
        public GridBordersInfo Borders
        {
            get
            {
                if (!v.TryGetValue(nameof(Borders), out var b)) v[nameof(Borders)] = b = new GridBordersInfo();
                return (GridBordersInfo)b;
            }
        }

        // Takes every value this style does not set itself (the base style name is not inherited).
        internal void Inherit(GridStyleInfo from)
        {
            foreach (var kv in from.v)
            {
                if (kv.Key == nameof(Borders)) Borders.Inherit((GridBordersInfo)kv.Value);
                else if (kv.Key != nameof(BaseStyle) && !v.ContainsKey(kv.Key)) v[kv.Key] = kv.Value;
            }
        }
    }

    public class GridBaseStyle
    {
        public string Name { get; set; }
        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();
    }

    public class GridBaseStylesMap
    {
        readonly Dictionary<string, GridBaseStyle> map = new Dictionary<string, GridBaseStyle>();
        public void AddRange(GridBaseStyle[] styles) { foreach (var s in styles) map[s.Name] = s; }
        internal GridStyleInfo Find(string name) => name != null && map.TryGetValue(name, out var b) ? b.StyleInfo : null;
    }

    public class GridColWidth
    {
        internal readonly int Index, Width;
        public GridColWidth(int index, int width) { Index = index; Width = width; }
    }

    public class GridRowHeight
    {
        internal readonly int Index, Height;
        public GridRowHeight(int index, int height) { Index = index; Height = height; }
    }

    public sealed class GridRangeInfo
    {
        enum Kind { Cells, Rows, Cols }
        readonly Kind kind;
        public int Top { get; }
        public int Left { get; }
        public int Bottom { get; }
        public int Right { get; }

        GridRangeInfo(Kind k, int top, int left, int bottom, int right)
        {
            kind = k; Top = Math.Min(top, bottom); Bottom = Math.Max(top, bottom); Left = Math.Min(left, right); Right = Math.Max(left, right);
        }

        public static GridRangeInfo Cell(int row, int col) => Cells(row, col, row, col);
        /// <summary>
        /// This factory is internal here, so code outside this assembly can only build cell ranges
        /// through Cell; in Syncfusion, GridRangeInfo.Cells is public.
        /// </summary>
        internal static GridRangeInfo Cells(int top, int left, int bottom, int right) => new GridRangeInfo(Kind.Cells, top, left, bottom, right);
        public static GridRangeInfo Row(int row) => Rows(row, row);
        public static GridRangeInfo Rows(int top, int bottom) => new GridRangeInfo(Kind.Rows, top, 0, bottom, int.MaxValue);
        public static GridRangeInfo Cols(int left, int right) => new GridRangeInfo(Kind.Cols, 0, left, int.MaxValue, right);

        public bool IsCells => kind == Kind.Cells;
        public bool IsRows => kind == Kind.Rows;
        public bool IsEmpty => Bottom < Top || Right < Left;
        internal bool Intersects(GridRangeInfo o) =>
            !IsEmpty && !o.IsEmpty && Top <= o.Bottom && o.Top <= Bottom && Left <= o.Right && o.Left <= Right;

        // R2, R2:R4, C1:C3, R2C3 or R2C3:R4C5.
        public string Info
        {
            get
            {
                string One(int r, int c) => kind == Kind.Rows ? "R" + r : kind == Kind.Cols ? "C" + c : "R" + r + "C" + c;
                return Top == Bottom && Left == Right || kind == Kind.Rows && Top == Bottom || kind == Kind.Cols && Left == Right
                    ? One(Top, Left) : One(Top, Left) + ":" + One(Bottom, Right);
            }
        }

        public override string ToString() => Info;
        public override bool Equals(object obj) => obj is GridRangeInfo o && o.kind == kind && o.Top == Top && o.Left == Left && o.Bottom == Bottom && o.Right == Right;
        public override int GetHashCode() => ((int)kind * 31 + Top) * 31 + Left ^ (Bottom * 17 + Right);
    }

    public class GridRangeInfoList : IEnumerable<GridRangeInfo>
    {
        readonly List<GridRangeInfo> items;
        internal GridRangeInfoList(IEnumerable<GridRangeInfo> ranges) { items = ranges.ToList(); }
        public bool Contains(GridRangeInfo range) => items.Contains(range);
        public bool AnyRangeIntersects(GridRangeInfo range) => items.Any(x => x.Intersects(range));
        public string Info => string.Join(";", items.Select(x => x.Info));
        public override string ToString() => Info;
        public IEnumerator<GridRangeInfo> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public delegate void GridPrepareViewStyleInfoEventHandler(object sender, GridPrepareViewStyleInfoEventArgs e);
    public delegate void GridSelectionChangingEventHandler(object sender, GridSelectionChangingEventArgs e);
    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);
    public delegate void GridCellButtonClickedEventHandler(object sender, GridCellButtonClickedEventArgs e);
    public delegate void GridCurrentCellActivatingEventHandler(object sender, GridCurrentCellActivatingEventArgs e);
    public delegate void GridCellClickEventHandler(object sender, GridCellClickEventArgs e);

    public class GridPrepareViewStyleInfoEventArgs : EventArgs
    {
        internal GridPrepareViewStyleInfoEventArgs(int row, int col, GridStyleInfo style) { RowIndex = row; ColIndex = col; Style = style; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public GridStyleInfo Style { get; }
    }

    public class GridSelectionChangingEventArgs : CancelEventArgs
    {
        internal GridSelectionChangingEventArgs(GridRangeInfo range, GridRangeInfo clickRange, GridSelectionReason reason) { Range = range; ClickRange = clickRange; Reason = reason; }
        public GridRangeInfo Range { get; }
        public GridRangeInfo ClickRange { get; }
        public GridSelectionReason Reason { get; }
    }

    public class GridSelectionChangedEventArgs : EventArgs
    {
        internal GridSelectionChangedEventArgs(GridRangeInfo range, GridRangeInfoList oldRanges, GridSelectionReason reason) { Range = range; OldRanges = oldRanges; Reason = reason; }
        public GridRangeInfo Range { get; }
        public GridRangeInfoList OldRanges { get; }
        public GridSelectionReason Reason { get; }
    }

    public class GridCellButtonClickedEventArgs : EventArgs
    {
        internal GridCellButtonClickedEventArgs(int row, int col) { RowIndex = row; ColIndex = col; }
        public int RowIndex { get; }
        public int ColIndex { get; }
    }

    public class GridCurrentCellActivatingEventArgs : CancelEventArgs
    {
        internal GridCurrentCellActivatingEventArgs(int row, int col) { RowIndex = row; ColIndex = col; }
        public int RowIndex { get; }
        public int ColIndex { get; }
    }

    public class GridCellClickEventArgs : CancelEventArgs
    {
        internal GridCellClickEventArgs(int row, int col, MouseEventArgs e) { RowIndex = row; ColIndex = col; MouseEventArgs = e; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public MouseEventArgs MouseEventArgs { get; }
    }
}
