/*
 * Wraps a Syncfusion GridControl as a table of options: row 0 holds column headers, column 0 holds
 * row headers, and the other cells are filled one at a time through SetCell. A per-cell CellTypes
 * array decides which cells are static, combo boxes or text boxes. It must be assigned before
 * SetCell and before the user interacts, because the handlers index it with grid coordinates.
 * Selection is kept to whole rows. Handlers that rewrite the grid's selection first unhook
 * SelectionChanging and SelectionChanged so their own changes do not re-enter them. ParseRange
 * rebuilds the cached row list just before SelectionChanged is raised. Modifier-key flags and the
 * hovered cell are tracked from key and mouse events and feed the click, selection and tooltip
 * logic. Schedule cells store their data in a tag tuple and open one shared ScheduleWizardForm
 * when their button is clicked.
 */
using Syncfusion.Windows.Forms.Grid;

using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.UICS;
using Tuple = System.Tuple;

namespace MELTEBEX.BEopt.OptionGrid
{
    [ToolboxBitmap(typeof(OptionGrid))]
    public partial class OptionGrid : UserControl
    {
        public delegate void SelectionChangedHandler(object sender, EventArgs e);
        [Description("Event raised when a selection has been changed in the grid by the user. Query the SelectedRows property to obtain the new set of selected rows.")]
        public virtual event SelectionChangedHandler SelectionChanged;
        public delegate void ValueChangedHandler(object sender, ValueChangeEventArgs e);
        [Description("Event raised when a user changes a ComboBox. ValueChangeEventArgs.RowNumber contains the affected row with the changed ComboBox.")]
        public virtual event ValueChangedHandler ValueChanged;

        // Event relays
        private void RaiseSelectionChangedEvent(object sender, EventArgs e)
        {
            // Rebuilding the row list before notifying means subscribers that read SelectedRows
            // see the grid's current selection, not a stale copy.
            ParseRange();
            SelectionChanged?.Invoke(sender, e);
        }

        /// <summary>
        /// Raised from CurrentCellChanged, for a dropped-down combo, and from
        /// CurrentCellEditingComplete, both times after the cell's value has been committed.
        /// </summary>
        private void RaiseValueChangedEvent(object sender, ValueChangeEventArgs e)
        {
            ValueChanged?.Invoke(sender, e);
        }

        // Fields
        private CellType[,] _cellTypes;
        private string[] _columnTooltips;
        private string[] _optionTooltips;
        /// <summary>
        /// Text colour given to cells by SetCell and by the ReadOnly setter; it is GrayText while
        /// the grid is read-only.
        /// </summary>
        private Color _txtColor = SystemColors.ControlText;
        /// <summary>
        /// Cached row indices of the grid selection, filled by ParseRange. The SelectedRows getter
        /// hands out this same list, so code that adds to it changes the cache directly.
        /// </summary>
        private readonly List<int> _selectedRows = new List<int>();
        /// <summary>
        /// Modifier flags are written both by KeyState, where a flag is set only when it is the
        /// single modifier held, and by KeyDown/KeyUp, where each flag is set on its own.
        /// </summary>
        private bool _shiftKey;
        private bool _altKey;
        private bool _ctrlKey;
        private bool _readOnly;
        /// <summary>
        /// Text margins that SetCell applies to every cell it fills.
        /// </summary>
        private readonly GridMarginsInfo _gmi = new GridMarginsInfo(0, 0, 10, 0);
        /// <summary>
        /// One-shot flag set when a click closes an open combo list. The next CurrentCellActivating
        /// consumes it, cancels that activation and resets it.
        /// </summary>
        private bool _closingDropDown;
        /// <summary>
        /// One-shot flag set when a text-box edit completes. Like _closingDropDown, it cancels and
        /// is cleared by the next CurrentCellActivating.
        /// </summary>
        private bool _cellEdited;
        /// <summary>
        /// Column and row under the mouse, recomputed by MouseMove. Each is -1 when the pointer is
        /// outside every column or row. SelectionChanging cancels in that case. Both start at 0
        /// until the first mouse move.
        /// </summary>
        private int colMouseOver;
        private int rowMouseOver;
        /// <summary>
        /// Last cell a tooltip was prepared for, so MouseMove does not rebuild the tooltip while
        /// the pointer stays in one cell.
        /// </summary>
        int _lastToolTipCol = -1;
        int _lastToolTipRow = -1;
        private readonly ToolTip toolTip;
        /// <summary>
        /// Static, so it is shared by every OptionGrid. Opening a schedule from any grid closes the
        /// window already open and reuses its size, location and tab.
        /// </summary>
        static ScheduleWizardForm sw;

        /// <summary>
        /// Choice list given to every combo cell below the header row. The third entry is present
        /// only while the selection mode is not One.
        /// </summary>
        readonly StringCollection evalAtChoices = new StringCollection();

        public OptionGrid(Font parentFont)
        {
            try
            {
                if (DesignMode)
                {
                    grdOption.RowCount = 1;
                    grdOption.ColCount = 1;
                    grdOption[0, 0].Text = string.Empty;
                    grdOption[0, 0].CellType = "Static";
                }

                // Set before InitializeComponent because the base styles built there take their
                // fonts and header font size from this.Font.
                Font = parentFont;

                InitializeComponent();

                // Registers the "ScheduleButton" cell type name that SetCell assigns and that
                // MouseMove and CellButtonClicked test for.
                grdOption.CellModels.Add("ScheduleButton", new EllipsisCellModel(grdOption.Model));
                GridCursors.SelectRowCursor = Cursors.Default;  // Disable cute grid combobox arrowheads

                // Events
                grdOption.PrepareViewStyleInfo += GrdOption_PrepareViewStyleInfo;
                grdOption.MouseEnter += GrdOption_MouseEnter;

                // An alpha of 1 makes the grid's blended selection overlay all but invisible.
                // Selected rows are coloured in PrepareViewStyleInfo instead.
                grdOption.AlphaBlendSelectionColor = Color.FromArgb(1, 0, 0, 0);
                grdOption.BackColor = Color.White;
                grdOption.Properties.BackgroundColor = Color.White;

                // Prevent editing combobox when double-clicked and dropped down
                if (grdOption.CellModels["ComboBox"] is GridComboBoxCellModel cbCellModels)
                {
                    cbCellModels.AllowDoubleClickChangeSelectedIndex = false;
                }

                // Order matters only for display; the third entry is removed and re-added by the
                // SelectionMode setter.
                evalAtChoices.Add("Wear Out");
                evalAtChoices.Add("Today");
                evalAtChoices.Add(BEoptCommon.Properties.Resources.EvalEither);

                // Only the left button starts a cell selection, which matches CellClick cancelling
                // every other button.
                grdOption.Model.Options.SelectCellsMouseButtonsMask = MouseButtons.Left;

                // The very long AutoPopDelay keeps a header tooltip visible for as long as the
                // pointer rests on the cell.
                toolTip = new ToolTip
                {
                    InitialDelay = 500,
                    ReshowDelay = 500,
                    AutoPopDelay = 1000000
                };
            }
            catch (Exception ex)
            {
                // Errors are shown rather than thrown, so construction can finish with the grid
                // only partly set up.
                ErrorDisplayForm.ShowError(ex);
            }
        }

        [Category("Grid"), Description("The read-only state of the grid.")]
        public bool ReadOnly
        {
            get => _readOnly;
            // Changing the mode recolours every existing cell. Later cells pick up the colour
            // through _txtColor in SetCell. Selection, activation and clicks are blocked
            // separately by the handlers while this is true.
            set
            {
                _readOnly = value;
                _txtColor = SystemColors.ControlText;
                if (value) _txtColor = SystemColors.GrayText;

                // Invalidation is suspended so the per-cell colour changes repaint once, at the
                // Refresh below, instead of once per cell.
                grdOption.SuspendInvalidate();

                // Bounds are inclusive because the grid keeps index 0 for headers and counts data
                // rows and columns from 1. For example, RowCount 3 means rows 0 to 3 are
                // recoloured.
                for (int j = 0, loopTo = grdOption.RowCount; j <= loopTo; j++)
                {
                    for (int i = 0, loopTo1 = grdOption.ColCount; i <= loopTo1; i++)
                    {
                        grdOption[j, i].TextColor = _txtColor;
                    }
                }

                grdOption.ResumeInvalidate();
                grdOption.Refresh();
            }
        }

        [Category("Grid"), Description("Used to set single selection, or multiple selection modes. Expected choices will be None, Single and MultiExtended.")]
        public SelectionMode SelectionMode
        {
            get => grdOption.ListBoxSelectionMode;
            // Only the cached row list is cleared; the grid's own selection stays until the next
            // ParseRange. Switching to One removes the third evaluation choice. Other modes add it
            // back only when it is missing, so toggling never duplicates it.
            set
            {
                _selectedRows.Clear();
                grdOption.ListBoxSelectionMode = value;
                if (value == SelectionMode.One)
                {
                    evalAtChoices.Remove(BEoptCommon.Properties.Resources.EvalEither);
                }
                else
                {
                    if (!evalAtChoices.Contains(BEoptCommon.Properties.Resources.EvalEither))
                    {
                        evalAtChoices.Add(BEoptCommon.Properties.Resources.EvalEither);
                    }
                }
            }
        }

        /// <summary>
        /// Exposes the inner GridControl so callers can reach grid features this control does not
        /// wrap.
        /// </summary>
        public GridControl Grid
        {
            get => grdOption;

            set => grdOption = value;
        }

        public int RowCount
        {
            get => grdOption.RowCount;
            set => grdOption.RowCount = value;
        }

        public int ColCount
        {
            get => grdOption.ColCount;
            set => grdOption.ColCount = value;
        }

        /// <summary>
        /// Indexed [row, col] in grid coordinates, so it must cover rows 0..RowCount and columns
        /// 0..ColCount. When null, SetCell makes every cell "Static" and CurrentCellActivating
        /// refuses to activate any cell.
        /// </summary>
        public CellType[,] CellTypes
        {
            get => _cellTypes;
            set => _cellTypes = value;
        }

        /// <summary>
        /// Indexed by column and used for header-row tooltips. MouseMove reads its Length whenever
        /// a header or schedule cell is hovered, so it should be set before the grid is shown.
        /// </summary>
        public string[] ColumnToolTips
        {
            get => _columnTooltips;
            set => _columnTooltips = value;
        }

        /// <summary>
        /// Indexed by row and used for tooltips on column 0.
        /// </summary>
        public string[] OptionTooltips
        {
            get => _optionTooltips;
            set => _optionTooltips = value;
        }

        /// <summary>
        /// The getter returns the live cache. The setter replaces the grid selection with one
        /// full-row range per given index and does not raise SelectionChanged.
        /// </summary>
        public IList<int> SelectedRows
        {
            get => _selectedRows;

            set
            {
                // Detached so that adding rows programmatically does not run the selection
                // handlers, which would rewrite ranges or raise SelectionChanged.
                grdOption.SelectionChanging -= GrdOption_SelectionChanging;
                grdOption.SelectionChanged -= GrdOption_SelectionChanged;
                grdOption.Selections.Clear();

                grdOption.SuspendLayout();
                // Select rows
                foreach (int rowNum in value)
                {
                    grdOption.Selections.Add(GridRangeInfo.Row(rowNum));
                }
                // The cache is rebuilt from the grid rather than copied from value, so both agree
                // on what was actually selected.
                ParseRange();

                grdOption.SelectionChanging += GrdOption_SelectionChanging;
                grdOption.SelectionChanged += GrdOption_SelectionChanged;
                grdOption.ResumeLayout();
            }
        }

        // Public Methods
        public void Clear()
        {
            grdOption.Clear(false);
        }

        /// <summary>
        /// Every width is reset to 200 before fitting, so each fit starts from the same width
        /// rather than from whatever the previous layout left.
        /// </summary>
        public void ResizeColumns()
        {
            for (int col = 0, loopTo = grdOption.ColCount; col <= loopTo; col++)
            {
                grdOption.ColWidths.SetSize(col, 200);
            }
            grdOption.ColWidths.ResizeToFit(GridRangeInfo.Cols(0, grdOption.ColCount));
        }

        public void ResizeRows()
        {
            grdOption.RowHeights.ResizeToFit(GridRangeInfo.Rows(0, grdOption.RowCount));
        }

        /// <summary>
        /// Fills one cell. Header row 0 keeps its own background. A schedule cell stores its value
        /// and schedule data in Tag, shows no text and returns early, so it gets no base style,
        /// icon or vertical alignment. Other cells use the enum name from CellTypes as both base
        /// style and cell type, so those names must match the base styles built in
        /// InitializeComponent. At most one icon is shown, with priority tooltip, then invalid,
        /// then valid.
        /// </summary>
        public void SetCell(int row, int col, string value, Color backcolor, bool displayToolTipIcon = false, bool displayInvalidMeasureIcon = false, bool displayValidMeasureIcon = false, bool displayScheduleIcon = false, string scheduleDatatype = "", PhysicalPropertyType schedulePropType = null, Option scheduleOption = null, string scheduleUnits = "")
        {
            grdOption[row, col].TextMargins = _gmi;
            grdOption[row, col].TextColor = _txtColor;
            if (row != 0)
                grdOption[row, col].BackColor = backcolor;

            string baseStyle = "Static";
            if (displayScheduleIcon)
            {
                grdOption[row, col].Text = string.Empty;
                // Tuple order must match the cast in GrdOption_CellButtonClicked: value, datatype,
                // property type, option, units.
                grdOption[row, col].Tag = Tuple.Create(value, scheduleDatatype, schedulePropType, scheduleOption, scheduleUnits);
                grdOption[row, col].CellType = "ScheduleButton";
                grdOption[row, col].HorizontalAlignment = GridHorizontalAlignment.Right;
                return;
            }

            // Set basestyle
            grdOption[row, col].Text = value;
            if (_cellTypes != null)
            {
                baseStyle = _cellTypes[row, col].ToString();
                grdOption[row, col].BaseStyle = baseStyle;

                // Only data rows get the shared choice list; a ComboBox entry in row 0 keeps only
                // the base style.
                if (_cellTypes[row, col] == CellType.ComboBox & row > 0)
                {
                    grdOption[row, col].ChoiceList = evalAtChoices;
                    grdOption[row, col].ExclusiveChoiceList = true;
                }
            }
            grdOption[row, col].CellType = baseStyle;

            if (displayToolTipIcon)
            {
                // Icons are imageList1 entries 0, 1 and 2. The fourth image in the list is not
                // used by SetCell.
                grdOption[row, col].ImageList = imageList1;
                grdOption[row, col].ImageIndex = 0;
                grdOption[row, col].ImageSizeMode = GridImageSizeMode.StretchAndCenter;
            }
            else if (displayInvalidMeasureIcon)
            {
                grdOption[row, col].ImageList = imageList1;
                grdOption[row, col].ImageIndex = 1;
                grdOption[row, col].ImageSizeMode = GridImageSizeMode.StretchAndCenter;
            }
            else if (displayValidMeasureIcon)
            {
                grdOption[row, col].ImageList = imageList1;
                grdOption[row, col].ImageIndex = 2;
                grdOption[row, col].ImageSizeMode = GridImageSizeMode.StretchAndCenter;
            }
            else
            {
                grdOption[row, col].ImageList = null;
            }

            // Set alignment
            if (row == 0)
            {
                grdOption[row, col].HorizontalAlignment = GridHorizontalAlignment.Center;
            }
            else if (col == 0)
            {
                grdOption[row, col].HorizontalAlignment = GridHorizontalAlignment.Left;
            }
            else
            {
                grdOption[row, col].HorizontalAlignment = GridHorizontalAlignment.Right;
            }
            grdOption[row, col].VerticalAlignment = GridVerticalAlignment.Middle;

        }

        /// <summary>
        /// Returns the displayed text. For a schedule cell this is empty, because its value lives
        /// in the Tag tuple.
        /// </summary>
        public string GetCell(int row, int col)
        {
            return grdOption[row, col].Text;
        }

        /// <summary>
        /// Compares the whole modifier state with a single key, so only one modifier held alone
        /// counts. Ctrl+Shift, for example, leaves all three flags false.
        /// </summary>
        private void KeyState()
        {
            _altKey = ModifierKeys == Keys.Alt;
            _ctrlKey = ModifierKeys == Keys.Control;
            _shiftKey = ModifierKeys == Keys.Shift;
        }

        /// <summary>
        /// Parses the text form of the selected ranges: every "R" is removed, the parts are split
        /// on ';', and a "first:last" part expands to every row in between. For example, "R2;R4:R6"
        /// gives 2, 4, 5, 6. A part that fails to parse adds row 0, and duplicates are kept.
        /// </summary>
        private void ParseRange()
        {
            _selectedRows.Clear();
            foreach (string x in grdOption.Selections.Ranges.ToString().Replace("R", "").Split(new[] { ";" }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (x.Contains(":"))
                {
                    string[] a = x.Split(new[] { ":" }, StringSplitOptions.RemoveEmptyEntries);
                    int.TryParse(a[0], out int minRow);
                    int.TryParse(a[1], out int maxRow);
                    for (int i = minRow, loopTo = maxRow; i <= loopTo; i++)
                    {
                        _selectedRows.Add(i);
                    }
                }
                else
                {
                    int.TryParse(x, out int row);
                    _selectedRows.Add(row);
                }
            }
        }

        /// <summary>
        /// Makes the given cell current if it is not already, otherwise starts editing it. Either
        /// way it then selects the editor's whole text so typing replaces the value. The renderer's
        /// control is cast to the grid's text box type, so any other editor control throws, and the
        /// error is shown by the calling handler.
        /// </summary>
        private void SelectCellText(int row, int col)
        {
            grdOption.Focus();
            if (!grdOption.CurrentCell.HasCurrentCellAt(row, col))
            {
                grdOption.CurrentCell.MoveTo(row, col, GridSetCurrentCellOptions.ExpandSelectionToCell, false);
            }
            else if (!grdOption.CurrentCell.IsEditing)
            {
                grdOption.CurrentCell.BeginEdit();
            }

            var txtBox = (GridOriginalTextBoxControl)grdOption.CurrentCell.Renderer.Control;
            txtBox.SelectionLength = txtBox.TextLength;
            txtBox.SelectionStart = 0;
        }

        // Events
        private void GrdOption_MouseEnter(object sender, EventArgs e)
        {
            // Takes keyboard focus on hover only while the containing form already has focus, so
            // hovering does not pull focus from another window.
            if (FindForm().ContainsFocus) grdOption.Focus();
        }

        /// <summary>
        /// Non-left clicks, read-only grids and text-box cells end here. In a data row that is not
        /// a combo, a plain click selects just that row. Alt adds the row and raises
        /// SelectionChanged when the row is new. Shift and Ctrl add nothing here and leave
        /// selection to SelectionChanging. Clicking a combo whose list is open closes it and sets
        /// _closingDropDown, so the reactivation that follows is cancelled.
        /// </summary>
        private void GrdOption_CellClick(object sender, GridCellClickEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + ", GridCellClickEventArgs.ColIndex: " + e.ColIndex + ", GridCellClickEventArgs.RowIndex: " + e.RowIndex + ", GridCellClickEventArgs.MouseEventArgs: " + e.MouseEventArgs.ToBEoptString());

                if (e.MouseEventArgs.Button != MouseButtons.Left)
                {
                    e.Cancel = true;
                    return;
                }

                if (_readOnly)
                {
                    e.Cancel = true;
                    return;
                }

                bool comboEditor = false;
                if (_cellTypes != null)
                {
                    comboEditor = _cellTypes[e.RowIndex, e.ColIndex] == CellType.ComboBox;
                }

                bool txtEditor = false;
                if (_cellTypes != null)
                {
                    txtEditor = _cellTypes[e.RowIndex, e.ColIndex] == CellType.TextBox;
                }

                if (txtEditor)
                {
                    e.Cancel = true;
                    return;
                }

                // Handle selections here
                if (!comboEditor & e.RowIndex > 0)
                {
                    // Unhooked so the grid selection rewritten below does not loop back through
                    // the selection handlers.
                    grdOption.SelectionChanging -= GrdOption_SelectionChanging;
                    grdOption.SelectionChanged -= GrdOption_SelectionChanged;

                    // Clear selections if no modifier key is pressed
                    if (!(_altKey | _shiftKey | _ctrlKey))
                    {
                        grdOption.Selections.Clear();
                        grdOption.Selections.Add(GridRangeInfo.Row(e.RowIndex));
                    }
                    else if (_altKey)
                    {
                        grdOption.Selections.Add(GridRangeInfo.Row(e.RowIndex));
                        if (!SelectedRows.Contains(e.RowIndex))
                        {
                            SelectedRows.Add(e.RowIndex);
                            RaiseSelectionChangedEvent(this, new EventArgs());
                        }
                    }

                    grdOption.SelectionChanging += GrdOption_SelectionChanging;
                    grdOption.SelectionChanged += GrdOption_SelectionChanged;
                }
                else if (comboEditor && grdOption.CurrentCell.IsDroppedDown)
                {
                    _closingDropDown = true;
                    grdOption.CurrentCell.CloseDropDown(Syncfusion.Windows.Forms.PopupCloseType.Deactivated);
                    grdOption.CurrentCell.Deactivate(false);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Cancels the first activation after a combo list was closed or a text edit completed,
        /// then clears both flags. After that, only data cells typed ComboBox or TextBox may become
        /// active. The header row, other types, a null CellTypes or read-only mode all cancel.
        /// </summary>
        private void GrdOption_CurrentCellActivating(object sender, GridCurrentCellActivatingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + ", GridCurrentCellActivatingEventArgs.ColIndex: " + e.ColIndex + ", GridCurrentCellActivatingEventArgs.RowIndex: " + e.RowIndex);
                if (_closingDropDown || _cellEdited)
                {
                    _closingDropDown = false;
                    _cellEdited = false;
                    e.Cancel = true;
                    return;
                }

                if (!_readOnly)
                {
                    // Don't allow tags cells to be activated
                    if (_cellTypes != null)
                    {
                        if (e.RowIndex == 0)
                        {
                            e.Cancel = true;
                        }
                        else if (!(_cellTypes[e.RowIndex, e.ColIndex] == CellType.ComboBox | _cellTypes[e.RowIndex, e.ColIndex] == CellType.TextBox))
                        {
                            e.Cancel = true;
                        }
                    }
                    else
                    {
                        e.Cancel = true;
                    }
                }
                else
                {
                    e.Cancel = true;
                    return;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Once an editable cell becomes current, its text is selected so the user can overwrite it
        /// straight away.
        /// </summary>
        private void GrdOption_CurrentCellActivated(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if (_cellTypes != null)
                {
                    if (_cellTypes[grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex] == CellType.TextBox || _cellTypes[grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex] == CellType.ComboBox)
                        SelectCellText(grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void GrdOption_CurrentCellChanging(object sender, CancelEventArgs e)
        {
        }

        /// <summary>
        /// A current-cell change while the combo list is dropped down is handled as a choice from
        /// the list. The value is committed and the cell closed before ValueChanged is raised, so
        /// listeners reading GetCell see the new text.
        /// </summary>
        private void GrdOption_CurrentCellChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if (grdOption.CurrentCell.IsDroppedDown)
                {
                    grdOption.CurrentCell.ConfirmChanges(true);
                    grdOption.CurrentCell.EndEdit();
                    grdOption.CurrentCell.Deactivate(false);
                    RaiseValueChangedEvent(this, new ValueChangeEventArgs(grdOption.CurrentCell.RowIndex));
                    grdOption.CurrentCell.EndEdit();
                    grdOption.CurrentCell.Deactivate(false);
                    grdOption.CurrentCell.Dispose();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Indexes CellTypes without a null check, so it relies on CellTypes being set whenever a
        /// cell can be edited. Setting _cellEdited for text boxes makes the next activation attempt
        /// cancel.
        /// </summary>
        private void GrdOption_CurrentCellEditingComplete(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if (_cellTypes[grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex] == CellType.TextBox || _cellTypes[grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex] == CellType.ComboBox)
                {
                    RaiseValueChangedEvent(this, new ValueChangeEventArgs(grdOption.CurrentCell.RowIndex));
                }

                if (_cellTypes[grdOption.CurrentCell.RowIndex, grdOption.CurrentCell.ColIndex] == CellType.TextBox)
                {
                    _cellEdited = true;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Unlike KeyState, each flag is read separately here, so Ctrl+Shift sets both the Ctrl and
        /// Shift flags.
        /// </summary>
        private void GrdOption_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                _altKey = e.Alt;
                _ctrlKey = e.Control;
                _shiftKey = e.Shift;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void GrdOption_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                _altKey = e.Alt;
                _ctrlKey = e.Control;
                _shiftKey = e.Shift;
                // Key value 27 is Escape; it deactivates the current cell.
                if (e.KeyValue == 27)
                {
                    grdOption.CurrentCell.Deactivate(true);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Editing ends first so the selection change never leaves an editor open. For mouse and
        /// cell clicks, every cell range becomes a full-row range over the same rows. For example,
        /// cells in rows 3 to 5 of column 2 become rows 3 to 5. SelectionChanged is raised for cell
        /// clicks and for mouse-wheel scrolling only.
        /// </summary>
        private void GrdOption_SelectionChanged(object sender, GridSelectionChangedEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + ", GridSelectionChangedEventArgs.Reason: " + e.Reason + ", GridSelectionChangedEventArgs.Range.Info: " + (e.Range == null ? "NULL" : e.Range.Info) + ", GridSelectionChangedEventArgs.OldRanges.Info: " + (e.OldRanges == null ? "NULL" : e.OldRanges.Info));
                grdOption.CurrentCell.EndEdit();
                grdOption.CurrentCell.Deactivate(false);

                if (e.Reason == GridSelectionReason.MouseClick | e.Reason == GridSelectionReason.CellClick)
                {
                    grdOption.SelectionChanging -= GrdOption_SelectionChanging;
                    grdOption.SelectionChanged -= GrdOption_SelectionChanged;
                    // Replacements are collected first so Selections is not modified while its
                    // ranges are being enumerated.
                    var rangesToUpdate = new Dictionary<GridRangeInfo, GridRangeInfo>();
                    foreach (GridRangeInfo range in grdOption.Selections.Ranges)
                    {
                        if (range.IsCells)
                        {
                            var newRange = GridRangeInfo.Rows(range.Top, range.Bottom);
                            rangesToUpdate.Add(range, newRange);
                        }
                        else if (range.IsRows)
                        {
                            rangesToUpdate.Add(range, range);
                        }
                    }

                    if (rangesToUpdate.Count > 0)
                    {
                        foreach (var val in rangesToUpdate)
                        {
                            grdOption.Selections.Remove(val.Key);
                            grdOption.Selections.Add(val.Value);
                        }
                    }

                    if (e.Reason == GridSelectionReason.CellClick)
                    {
                        RaiseSelectionChangedEvent(this, new EventArgs());
                    }

                    grdOption.SelectionChanging += GrdOption_SelectionChanging;
                    grdOption.SelectionChanged += GrdOption_SelectionChanged;
                }
                else if (e.Reason == GridSelectionReason.MouseWheelScroll)
                {
                    RaiseSelectionChangedEvent(this, new EventArgs());
                }

                grdOption.Refresh();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Cancels while read-only, on window activation, and when the pointer was last seen
        /// outside the cells. Uses the hovered cell from the last MouseMove, not the range being
        /// changed.
        /// </summary>
        private void GrdOption_SelectionChanging(object sender, GridSelectionChangingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + ", GridSelectionChangingEventArgs.Reason: " + e.Reason + ", GridSelectionChangingEventArgs.Range.Info: " + (e.Range == null ? "NULL" : e.Range.Info) + ", GridSelectionChangingEventArgs.ClickRange.Info: " + (e.ClickRange == null ? "NULL" : e.ClickRange.Info));
                if (_readOnly)
                {
                    e.Cancel = true;
                    return;
                }

                if (e.Reason == GridSelectionReason.WindowActivate)
                {
                    e.Cancel = true;
                    return;
                }

                if (rowMouseOver == -1 || colMouseOver == -1)
                {
                    e.Cancel = true;
                    return;
                }

                KeyState();

                // Because | binds tighter than &&, this reads as CellTypes set and the hovered
                // cell being either a ComboBox or a TextBox; such a cell never starts a selection.
                if (_cellTypes != null && colMouseOver >= 0 && _cellTypes[rowMouseOver, colMouseOver] == CellType.ComboBox | _cellTypes[rowMouseOver, colMouseOver] == CellType.TextBox)
                {
                    e.Cancel = true;
                }

                if (grdOption.ListBoxSelectionMode != SelectionMode.One)
                {
                    // With Alt held in a multi-row mode, existing cell ranges become full rows.
                    // The clicked row is added by hand and the grid's own change is cancelled.
                    // Header row 0 is never added, because Bottom must be above 0.
                    if (e.Reason == GridSelectionReason.MouseClick && _altKey)
                    {
                        grdOption.SelectionChanging -= GrdOption_SelectionChanging;
                        grdOption.SelectionChanged -= GrdOption_SelectionChanged;
                        var rangesToUpdate = new Dictionary<GridRangeInfo, GridRangeInfo>();

                        foreach (GridRangeInfo range in grdOption.Selections.Ranges)
                        {
                            if (range.IsCells)
                            {
                                var newRange = GridRangeInfo.Rows(range.Top, range.Bottom);
                                rangesToUpdate.Add(range, newRange);
                            }
                        }

                        if (rangesToUpdate.Count > 0)
                        {
                            foreach (var val in rangesToUpdate)
                            {
                                grdOption.Selections.Remove(val.Key);
                                grdOption.Selections.Add(val.Value);
                            }
                        }

                        if (e.ClickRange.Bottom > 0)
                        {
                            if (!grdOption.Selections.Ranges.Contains(GridRangeInfo.Row(e.ClickRange.Bottom)))
                            {
                                grdOption.Selections.Add(GridRangeInfo.Row(e.ClickRange.Bottom));
                                e.Cancel = true;
                            }
                        }

                        grdOption.SelectionChanging += GrdOption_SelectionChanging;
                        grdOption.SelectionChanged += GrdOption_SelectionChanged;
                    }
                }
                else if (_cellTypes != null)
                {
                    grdOption.SelectionChanging -= GrdOption_SelectionChanging;
                    grdOption.SelectionChanged -= GrdOption_SelectionChanged;

                    if (!(e.Range.IsEmpty))
                    {
                        _selectedRows.Clear();
                        grdOption.Selections.Clear();
                        _selectedRows.Add(e.ClickRange.Bottom);
                        grdOption.Selections.Add(GridRangeInfo.Row(e.ClickRange.Bottom));
                    }

                    grdOption.SelectionChanging += GrdOption_SelectionChanging;
                    grdOption.SelectionChanged += GrdOption_SelectionChanged;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void GrdOption_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // Refreshed on every move so the modifier flags stay current even without key
                // events reaching the grid.
                KeyState();

                // Determine cell mouse is over
                // For some reason GscGrid.CurrentCellAt() isn't working, so have to write own logic
                colMouseOver = -1;
                // Columns are hit-tested against row 0 bounds and rows against column 0 bounds.
                // Both loops are inclusive of the count. The first match wins, so a point on a
                // shared edge belongs to the lower index.
                for (int j = 0, loopTo = grdOption.ColCount; j <= loopTo; j++)
                {
                    var r = grdOption.GetCellRenderer(0, j).GetCellBoundsCore(0, j);
                    if (r.Left <= e.X && r.Right >= e.X)
                    {
                        colMouseOver = j;
                        break;
                    }
                }
                rowMouseOver = -1;
                for (int j = 0, loopTo1 = grdOption.RowCount; j <= loopTo1; j++)
                {
                    var r = grdOption.GetCellRenderer(j, 0).GetCellBoundsCore(j, 0);
                    if (r.Top <= e.Y && r.Bottom >= e.Y)
                    {
                        rowMouseOver = j;
                        break;
                    }
                }

                if (colMouseOver == -1 || rowMouseOver == -1)
                {
                    toolTip.Active = false;
                    return;
                }

                bool isCellSchedButton = grdOption[rowMouseOver, colMouseOver].CellType == "ScheduleButton";
                // The rightmost 23 pixels of the hovered cell count as the schedule button area.
                bool isMouseInCBButton = e.X > grdOption.GetCellRenderer(rowMouseOver, colMouseOver).GetCellBoundsCore(rowMouseOver, colMouseOver).Right - 23;

                // Leaving the button area of a schedule cell hides its tooltip.
                if (isCellSchedButton && toolTip.Active && !isMouseInCBButton)
                {   // Hide tooltip
                    toolTip.Active = false;
                }

                // Tooltips exist only for header row 0, header column 0 and schedule cells.
                if ((rowMouseOver == 0 || colMouseOver == 0) || isCellSchedButton)
                {
                    // Rebuilt only when no tooltip is showing or the hovered cell changed, so
                    // moving within one cell does not restart the tooltip.
                    if (!toolTip.Active || colMouseOver != _lastToolTipCol || rowMouseOver != _lastToolTipRow)
                    {
                        if (toolTip.Active)
                        {   // Hide active tooltip
                            toolTip.Active = false;
                        }
                        if (isCellSchedButton)
                        {   // Show tooltip if over schedule button
                            if (isMouseInCBButton)
                                toolTip.Active = true;
                        }
                        else
                        {   // Show tooltip if over row/col header cell
                            toolTip.Active = true;
                        }

                        toolTip.ReshowDelay = 500;

                        // Display Tooltip
                        if (colMouseOver < _columnTooltips.Length)
                        {
                            if (rowMouseOver == 0 && colMouseOver < _columnTooltips.Count())
                            {
                                toolTip.SetToolTip(grdOption, _columnTooltips[colMouseOver].SetToolTipTextWidth(100));
                            }
                            else if (colMouseOver == 0 && rowMouseOver < _optionTooltips.Count())
                            {
                                toolTip.SetToolTip(grdOption, _optionTooltips[rowMouseOver].SetToolTipTextWidth(100));
                            }
                            else if (isCellSchedButton)
                            {
                                toolTip.SetToolTip(grdOption, "View Schedule".SetToolTipTextWidth(100));
                            }
                        }
                    }
                    // Recorded even when no text was set, so the same cell is not reprocessed
                    // until the pointer leaves it or the tooltip goes inactive.
                    _lastToolTipCol = colMouseOver;
                    _lastToolTipRow = rowMouseOver;
                }
                else
                {   // Hide active tooltip
                    toolTip.Active = false;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void GrdOption_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                // Refreshes the modifier flags at the press so the click and selection handlers
                // that follow read current keys.
                KeyState();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Paints every cell in a selected row. The cell being edited keeps normal text on white so
        /// its editor stays readable. Read-only selections use white text on the highlight colour;
        /// otherwise the system highlight text colour is used.
        /// </summary>
        private void GrdOption_PrepareViewStyleInfo(object sender, GridPrepareViewStyleInfoEventArgs e)
        {
            try
            {
                if (grdOption.Selections.GetSelectedRows(true, false).AnyRangeIntersects(GridRangeInfo.Cell(e.RowIndex, e.ColIndex)))
                {
                    if (e.ColIndex == grdOption.CurrentCell.ColIndex && e.RowIndex == grdOption.CurrentCell.RowIndex && grdOption.CurrentCell.IsEditing)
                    {
                        e.Style.TextColor = SystemColors.ControlText;
                        e.Style.BackColor = Color.White;
                    }
                    else if (_readOnly)
                    {
                        e.Style.TextColor = Color.White;
                        e.Style.BackColor = SystemColors.Highlight;
                    }
                    else
                    {
                        e.Style.TextColor = SystemColors.HighlightText;
                        e.Style.BackColor = SystemColors.Highlight;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Only schedule cells react. Any open schedule window, possibly from another grid, is
        /// closed and disposed first, and its size, location and tab are carried into the new one.
        /// The tag tuple written by SetCell supplies the description, datatype, property type,
        /// option and units. The new window is shown modeless.
        /// </summary>
        private void GrdOption_CellButtonClicked(object sender, GridCellButtonClickedEventArgs e)
        {
            try
            {
                if (grdOption[e.RowIndex, e.ColIndex].CellType == "ScheduleButton")
                {
                    Size? scheduleFormSize = null;
                    Point? scheduleFormLocation = null;
                    int? scheduleFormTabIndex = null;
                    if (sw != null)
                    {
                        scheduleFormSize = sw.Size;
                        scheduleFormLocation = sw.Location;
                        scheduleFormTabIndex = sw.GetSelectedTabIndex();
                        sw.Close();
                        sw.Dispose();
                        sw = null;
                    }

                    var tag = (Tuple<string, string, PhysicalPropertyType, Option, string>)grdOption[e.RowIndex, e.ColIndex].Tag;
                    string buildingDescription = tag.Item1;
                    string schedDataType = tag.Item2;
                    PhysicalPropertyType propType = tag.Item3;
                    Option opt = tag.Item4;
                    string schedUnits = tag.Item5;

                    // Keeps the header text up to the first newline. For example, "Case A"
                    // followed by a newline and a tip yields "Case A".
                    string caseName = grdOption[0, e.ColIndex].Text.Split(new[] { Environment.NewLine }, StringSplitOptions.None)[0];  // Remove tooltip text from header name if necessary

                    IDictionary<Tuple<string, string>, string> sched_comps = BEoptProject.GetComparisonSchedules(propType, opt);

                    sw = new ScheduleWizardForm(Font, buildingDescription, schedUnits, schedDataType, opt.Name, propType.Name, true, true, caseName, scheduleFormSize, scheduleFormLocation, scheduleFormTabIndex, sched_comps);
                    sw.Show();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }

    /// <summary>
    /// Carries the grid row whose cell value changed, taken from the current cell when the event is
    /// raised.
    /// </summary>
    [Serializable]
    public class ValueChangeEventArgs : EventArgs
    {
        public ValueChangeEventArgs(int row)
        {
            RowNumber = row;
        }

        public int RowNumber;
    }
}
