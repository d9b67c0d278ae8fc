/*
 * Holds the layout model for a chart grid: a fixed set of columns created up front, a list of rows
 * that callers fill, and the cells inside each row, each with a rectangle in control coordinates.
 * Columns are identified by their position in the list, which the constructor makes equal to their
 * Index, and VisibleColumns sorts by that Index through ChartColumn.CompareTo. Row cells are
 * looked up by the same column position, so ActiveValuePosition expects each row's Cells to line
 * up with Columns. UpdatePositions moves every row, column and cell rectangle by the same scroll
 * offset, so all three stay in step after scrolling.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace MELTEBEX.BEopt.UICS
{
    public class ChartGrid
    {
        /// <summary>
        /// Filled once by the constructor, and no member here adds or removes columns afterwards,
        /// so its count stays at numCols.
        /// </summary>
        private readonly List<ChartColumn> _cols;
        /// <summary>
        /// Starts empty and is filled by callers through Rows; nothing here assigns row Index
        /// values.
        /// </summary>
        private readonly List<ChartRow> _rows = new List<ChartRow>();

        /// <summary>
        /// Creates numCols columns with Index 0, 1, 2 and so on, all visible by default. A numCols
        /// of zero gives an empty grid, and a negative value makes the List capacity constructor
        /// throw ArgumentOutOfRangeException.
        /// </summary>
        public ChartGrid(int numCols)
        {
            _cols = new List<ChartColumn>(numCols);

            for (int i = 0; i < numCols; i++)
            {
                var col = new ChartColumn();
                col.Index = i;
                _cols.Add(col);
            }
        }

        /// <summary>
        /// Returns the live list rather than a copy, so callers' additions and removals change the
        /// grid directly.
        /// </summary>
        internal List<ChartRow> Rows
        {
            get
            {
                return _rows;
            }
        }

        internal List<ChartColumn> Columns
        {
            get
            {
                return _cols;
            }
        }

        /// <summary>
        /// Builds a new list on each call, skipping hidden columns and sorting the rest by Index.
        /// That order equals list order as long as no caller has changed a column's Index.
        /// </summary>
        internal List<ChartColumn> VisibleColumns
        {
            get
            {
                var cols = new List<ChartColumn>();
                int col_loopTo = _cols.Count - 1;
                for (int col = 0; col <= col_loopTo; ++col)
                {
                    if (_cols[col].IsVisible)
                        cols.Add(_cols[col]);
                }
                // List.Sort without a comparer uses ChartColumn's IComparable implementation,
                // which compares Index values.
                cols.Sort();
                return cols;
            }
        }

        /// <summary>
        /// Counts the same columns VisibleColumns would return, without allocating a list.
        /// </summary>
        internal int NumberOfVisibleColumns
        {
            get
            {
                int count = 0;
                int col_loopTo = _cols.Count - 1;
                for (int col = 0; col <= col_loopTo; ++col)
                {
                    if (_cols[col].IsVisible)
                        count += 1;
                }
                return count;
            }
        }

        /// <summary>
        /// Returns the ValuePosition of the given row's cell in the first active column, found by
        /// list position, and returns 0 when no column is active or the row has no cells. For
        /// example, with columns 0 and 2 active, the result is that row's Cells[0].ValuePosition.
        /// The row is only indexed once an active column is reached, and an out-of-range rowIndex
        /// then throws ArgumentOutOfRangeException.
        /// </summary>
        internal int ActiveValuePosition(int rowIndex)
        {
            int col_loopTo = _cols.Count - 1;
            for (int col = 0; col <= col_loopTo; ++col)
            {
                if (_cols[col].IsActive && _rows[rowIndex].Cells.Count > 0)
                    return _rows[rowIndex].Cells[col].ValuePosition;
            }
            return 0;
        }

        /// <summary>
        /// Adds autoScrollPosition to the X and Y of each row, column and cell rectangle and keeps
        /// their sizes. The offset is relative, so calling twice with the same point moves
        /// everything twice; a cell at (10, 40) with an offset of (0, -20) ends at (10, 20).
        /// </summary>
        internal void UpdatePositions(System.Drawing.Point autoScrollPosition)
        {
            int row_loopTo = _rows.Count - 1;
            for (int row = 0; row <= row_loopTo; ++row)
            {
                // Rectangle is a struct returned by value from Bounds, so a new rectangle is
                // assigned; setting X or Y on the returned copy is not allowed in C#.
                _rows[row].Bounds = new Rectangle(_rows[row].Bounds.X + autoScrollPosition.X, _rows[row].Bounds.Y + autoScrollPosition.Y, _rows[row].Bounds.Width, _rows[row].Bounds.Height);
            }

            int col_loopTo1 = _cols.Count - 1;
            for (int col = 0; col <= col_loopTo1; ++col)
            {
                _cols[col].Bounds = new Rectangle(_cols[col].Bounds.X + autoScrollPosition.X, _cols[col].Bounds.Y + autoScrollPosition.Y, _cols[col].Bounds.Width, _cols[col].Bounds.Height);
            }

            int row_loopTo1 = _rows.Count - 1;
            for (int row = 0; row <= row_loopTo1; ++row)
            {
                int col_loopTo2 = _rows[row].Cells.Count - 1;
                for (int col = 0; col <= col_loopTo2; ++col)
                {
                    _rows[row].Cells[col].Bounds = new Rectangle(_rows[row].Cells[col].Bounds.X + autoScrollPosition.X, _rows[row].Cells[col].Bounds.Y + autoScrollPosition.Y, _rows[row].Cells[col].Bounds.Width, _rows[row].Cells[col].Bounds.Height);
                }
            }
        }
    }

    /// <summary>
    /// One grid row, holding its cells in column order, a screen rectangle and flags; the caller
    /// sets Index before adding cells.
    /// </summary>
    internal class ChartRow
    {
        private readonly List<ChartCell> _cells = new List<ChartCell>();
        private Rectangle _bounds;
        private int _index;
        private int _numCols;
        private bool _isHeader;

        public IList<MELTEBEX.BEopt.ObjLibCS.DesignOption> AvailableOptions { get; set; }
        public int MaxSelectedOptionNum { get; set; }
        public string Tag { get; set; }

        /// <summary>
        /// Stamps the cell with this row's current Index. Cells added before Index is set, or kept
        /// after it changes, keep the old value.
        /// </summary>
        internal void Add(ChartCell cell)
        {
            cell.RowIndex = _index;
            _cells.Add(cell);
        }

        internal int Index
        {
            get
            {
                return _index;
            }
            set
            {
                _index = value;
            }
        }

        /// <summary>
        /// Stored separately from Cells.Count, and nothing here keeps the two equal.
        /// </summary>
        internal int NumberOfColumns
        {
            get
            {
                return _numCols;
            }
            set
            {
                _numCols = value;
            }
        }

        internal Rectangle Bounds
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

        internal bool IsHeader
        {
            get
            {
                return _isHeader;
            }
            set
            {
                _isHeader = value;
            }
        }

        internal List<ChartCell> Cells => _cells;
    }
    /// <summary>
    /// One grid column. Ordering compares only Index, so two columns with equal Index compare as 0
    /// whatever their other state.
    /// </summary>
    public class ChartColumn : IComparable
    {
        private Rectangle _bounds;
        private string _name;
        private bool _isActive;
        private int _index;
        /// <summary>
        /// Columns start visible, unlike ChartCell, whose visibility flag starts false.
        /// </summary>
        private bool _isVisible = true;

        internal bool IsVisible
        {
            get
            {
                return _isVisible;
            }
            set
            {
                _isVisible = value;
            }
        }

        internal bool IsActive
        {
            get
            {
                return _isActive;
            }
            set
            {
                _isActive = value;
            }
        }

        internal int Index
        {
            get
            {
                return _index;
            }
            set
            {
                _index = value;
            }
        }

        /// <summary>
        /// Returns 1, -1 or 0 by comparing Index values. An argument that is not a ChartColumn
        /// throws InvalidCastException, and null throws NullReferenceException when Index is read.
        /// </summary>
        public int CompareTo(object col)
        {
            var col1 = (ChartColumn)col;
            if (_index > col1.Index)
                return 1;
            else if (col1.Index > _index)
                return -1;
            else
                return 0;
        }

        internal Rectangle Bounds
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

        internal string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }
    }
    /// <summary>
    /// One drawn cell, holding its rectangle, the raw Value and a separate DisplayValue string, its
    /// row and column indexes, and drawing flags.
    /// </summary>
    internal class ChartCell
    {
        private Rectangle _bounds;
        private bool _isVisible;
        private int _rowIndex;
        /// <summary>
        /// Starts at -1 rather than 0, so a cell whose column was never assigned has an index
        /// distinct from the first column's 0.
        /// </summary>
        private int _colIndex = -1;
        private object _value;
        private string _displayValue;
        private int _valuePosition;
        private bool _isHeader;
        private bool _isActive;
        private bool _overrideActive;
        /// <summary>
        /// Defaults to the shared system white brush until a caller assigns another.
        /// </summary>
        private Brush _color = System.Drawing.Brushes.White;

        public bool IsText { get; set; }
        public object Tag { get; set; }
        public int TextWidth { get; set; }
        public Rectangle TooltipRect { get; set; }

        /// <summary>
        /// Set by ChartRow.Add from the row's Index at the time the cell is added.
        /// </summary>
        internal int RowIndex
        {
            get
            {
                return _rowIndex;
            }
            set
            {
                _rowIndex = value;
            }
        }

        internal int ColIndex
        {
            get
            {
                return _colIndex;
            }
            set
            {
                _colIndex = value;
            }
        }

        /// <summary>
        /// ChartGrid.ActiveValuePosition reads this from the cell in the first active column.
        /// </summary>
        internal int ValuePosition
        {
            get
            {
                return _valuePosition;
            }
            set
            {
                _valuePosition = value;
            }
        }

        internal bool IsVisible
        {
            get
            {
                return _isVisible;
            }
            set
            {
                _isVisible = value;
            }
        }

        internal bool IsHeader
        {
            get
            {
                return _isHeader;
            }
            set
            {
                _isHeader = value;
            }
        }

        internal bool IsActive
        {
            get
            {
                return _isActive;
            }
            set
            {
                _isActive = value;
            }
        }

        internal bool OverrideActive
        {
            get
            {
                return _overrideActive;
            }
            set
            {
                _overrideActive = value;
            }
        }

        internal Brush Color
        {
            get
            {
                return _color;
            }
            set
            {
                _color = value;
            }
        }

        internal Rectangle Bounds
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

        internal object Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }

        internal string DisplayValue
        {
            get
            {
                return _displayValue;
            }
            set
            {
                _displayValue = value;
            }
        }
    }
}
