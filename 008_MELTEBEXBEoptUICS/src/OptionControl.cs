using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// The options screen of a case for one design: above, the tree of groups and categories with
    /// each category's option strip (and the bar that scrolls the strips); below, the grid of the
    /// selected category's options with their properties. Selecting in either changes the
    /// design's selected options.
    /// </summary>
    public class OptionControl : UserControl
    {
        private readonly BEoptCase _beoptCase;
        private BEoptDesign _currentDesign;
        private readonly L8SplitContainer _split = new L8SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal };
        private readonly OptionTreeView _tree;
        private readonly OptionGrid.OptionGrid _grid;
        private Category _gridCategory;
        private IList<DesignOption> _gridRows = new List<DesignOption>();
        private bool _evalAtColumn;
        private readonly HashSet<string> _hiddenColumns = new HashSet<string>();

        public HScrollBar HBar { get; } = new HScrollBar { Dock = DockStyle.Bottom, Visible = false };
        /// <summary>
        /// The tree's selected node as "level||text".
        /// </summary>
        public string CurrentNode { get; set; }
        /// <summary>The category whose options the grid shows, or null.</summary>
        public Category GridCategory { get { return _gridCategory; } }

        public OptionControl(BEoptDesign design, BEoptCase aCase, Font parentFont)
        {
            Font = parentFont;
            _beoptCase = aCase;
            _currentDesign = design;
            _tree = new OptionTreeView(design, new List<Category>(), parentFont) { Dock = DockStyle.Fill };
            _grid = new OptionGrid.OptionGrid(parentFont) { Dock = DockStyle.Fill };
            _split.Panel1.Controls.Add(HBar);
            _split.Panel1.Controls.Add(_tree);
            _tree.BringToFront();
            _split.Panel2.Controls.Add(_grid);
            _split.Panel2Collapsed = true;
            Controls.Add(_split);
            HBar.Scroll += (s, e) => _tree.HScrollOptionStrips(HBar.Value);
            _grid.SelectionChanged += Grid_SelectionChanged;
            _grid.ValueChanged += Grid_ValueChanged;
        }

        /// <summary>
        /// Setting a design (even the same one) redraws the strips and the grid for it.
        /// </summary>
        public BEoptDesign CurrentDesign
        {
            get { return _currentDesign; }
            set
            {
                _currentDesign = value;
                RefreshTreeOptions();
                if (GridIsVisible)
                    RefreshGridOptions(null);
            }
        }

        /// <summary>
        /// Parametric and optimization designs take several options per category.
        /// </summary>
        public bool IsMultiSelect
        {
            get { return _currentDesign.DesignType == BEoptDesign.DesignTypeEnum.Parametric || _currentDesign.DesignType == BEoptDesign.DesignTypeEnum.Optimization; }
        }

        /// <summary>
        /// A design that another design of the case fills (a reference or start design that
        /// follows it) is not chosen by hand.
        /// </summary>
        public bool ReadOnly
        {
            get { return _beoptCase.Designs.Any(d => d.ChildDesigns != null && d.ChildDesigns.Contains(_currentDesign)); }
        }

        public bool GridIsVisible
        {
            get { return !_split.Panel2Collapsed; }
        }

        public void SetGridVisibility(bool visible)
        {
            _split.Panel2Collapsed = !visible;
        }

        public void SetContextMenu(ContextMenuStrip menu)
        {
            _grid.Grid.ContextMenuStrip = menu;
        }

        public void OptionControl_VisibleChanged(object sender, EventArgs e)
        {
            try
            {
                if (!Visible)
                    return;
                RefreshTreeOptions();
                if (GridIsVisible)
                    RefreshGridOptions(null);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Adds or drops categories whose options changed, then redraws every strip for the design.
        /// </summary>
        public void RefreshTreeOptions()
        {
            _tree.PopulateNodes(_currentDesign, new List<Category>(), _tree.Nodes.Count > 0);
            _tree.RefreshOptions();
            if (_tree.SelectedNode == null && _tree.Nodes.Count > 0)
                _tree.ResetNodeExpansionState(string.Empty);
        }

        /// <summary>
        /// Fills the grid with the options of the category (null: the tree's selected one): the
        /// option names, an Evaluate At column in a retrofit case's new designs, and one column per
        /// property type the options have.
        /// </summary>
        public void RefreshGridOptions(Category category)
        {
            _gridCategory = category ?? _tree.SelectedNode?.Tag as Category;
            if (_gridCategory == null)
                return;
            _gridRows = _gridCategory.AvailableDesignOptionsForCategory(_currentDesign, BEoptProject.ShowNonMeasureOptions);
            _evalAtColumn = _beoptCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit && _currentDesign.DesignType != BEoptDesign.DesignTypeEnum.Existing;
            IList<PhysicalPropertyType> propTypes = GridPropertyTypes().Where(t => !_hiddenColumns.Contains(t.Name)).ToList();
            int firstProp = _evalAtColumn ? 2 : 1;

            _grid.Clear();
            _grid.SelectionMode = IsMultiSelect ? SelectionMode.MultiExtended : SelectionMode.One;
            _grid.RowCount = _gridRows.Count;
            _grid.ColCount = propTypes.Count + firstProp - 1;
            _grid.CellTypes = new OptionGrid.CellType[_gridRows.Count + 1, _grid.ColCount + 1];
            _grid.ColumnToolTips = new[] { _gridCategory.Description ?? string.Empty }.Concat(_evalAtColumn ? new[] { "When the option is evaluated: now or when the existing one wears out" } : new string[0]).Concat(propTypes.Select(t => t.Definition ?? string.Empty)).ToArray();
            _grid.OptionTooltips = new[] { string.Empty }.Concat(_gridRows.Select(d => d.Option.Name)).ToArray();
            _grid.SetCell(0, 0, _gridCategory.Name, SystemColors.Control);
            if (_evalAtColumn)
                _grid.SetCell(0, 1, "Evaluate At", SystemColors.Control);
            for (int c = 0; c < propTypes.Count; c++)
                _grid.SetCell(0, c + firstProp, string.IsNullOrEmpty(propTypes[c].Units) ? propTypes[c].Name : propTypes[c].Name + Environment.NewLine + "(" + propTypes[c].Units + ")", SystemColors.Control);
            for (int r = 1; r <= _gridRows.Count; r++)
            {
                Option opt = _gridRows[r - 1].Option;
                _grid.SetCell(r, 0, r + ". " + opt.Name, Color.White);
                if (_evalAtColumn)
                {
                    _grid.CellTypes[r, 1] = OptionGrid.CellType.ComboBox;
                    _grid.SetCell(r, 1, Extensions.ToString(_gridRows[r - 1].RetrofitEvalType), Color.White);
                }
                for (int c = 0; c < propTypes.Count; c++)
                {
                    string value = opt.PropertyValueForPropertyType(propTypes[c]);
                    if (propTypes[c].IsScheduleDatatype)
                        _grid.SetCell(r, c + firstProp, value, Color.White, displayScheduleIcon: true, scheduleDatatype: propTypes[c].DataType, schedulePropType: propTypes[c], scheduleOption: opt, scheduleUnits: propTypes[c].Units);
                    else
                        _grid.SetCell(r, c + firstProp, value, Color.White);
                }
            }
            _grid.ResizeColumns();
            _grid.ResizeRows();
            _grid.ReadOnly = ReadOnly;
            RefreshGridSelections();
        }

        private IList<PhysicalPropertyType> GridPropertyTypes()
        {
            return _gridRows.SelectMany(d => d.Option.Properties.Select(p => p.PhysicalPropertyType)).Where(t => t != null).Distinct().OrderBy(t => t.DisplayOrder).ToList();
        }

        /// <summary>
        /// Lets the user pick which property columns the grid shows.
        /// </summary>
        public void ChooseColumns()
        {
            if (_gridCategory == null)
                return;
            IList<string> names = GridPropertyTypes().Select(t => t.Name).ToList();
            using (var form = new ListSelectionForm("Columns to show:", "Choose Columns", names, names.Where(n => !_hiddenColumns.Contains(n)).ToList()))
            {
                if (form.ShowDialog(this) != DialogResult.OK)
                    return;
                foreach (string name in names)
                {
                    if (form.SelectedItems.Contains(name)) _hiddenColumns.Remove(name); else _hiddenColumns.Add(name);
                }
            }
            RefreshGridOptions(_gridCategory);
        }

        /// <summary>
        /// Marks the grid rows whose options the design has selected.
        /// </summary>
        public void RefreshGridSelections()
        {
            _grid.SelectedRows = Enumerable.Range(1, _gridRows.Count).Where(r => _gridRows[r - 1].Selected).ToList();
        }

        /// <summary>
        /// The grid's selected rows become the design's selection in the category, as the option
        /// strip does it.
        /// </summary>
        private void Grid_SelectionChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if (_gridCategory == null || ReadOnly)
                    return;
                _currentDesign.MassSelect = true;
                for (int r = 1; r <= _gridRows.Count; r++)
                    _gridRows[r - 1].Selected = _grid.SelectedRows.Contains(r);
                _currentDesign.MassSelect = false;
                _currentDesign.ResetRelatedCategoryProvideOptions(_gridCategory, false);
                _currentDesign.SynchChildDesign(null);
                _tree.RefreshSelections();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void Grid_ValueChanged(object sender, OptionGrid.ValueChangeEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + ", row: " + e.RowNumber);
                if (_evalAtColumn && e.RowNumber > 0 && e.RowNumber <= _gridRows.Count)
                    _gridRows[e.RowNumber - 1].RetrofitEvalType = _grid.GetCell(e.RowNumber, 1).FromString();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
