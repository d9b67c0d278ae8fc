/*
 * A two-step dialog edits one Option in place. The first panel edits its name, option type and
 * physical property values. The second panel edits its material cost and lifetime economic
 * properties and the labor-cost economic properties of its associated measures. Next and Previous
 * share one button and swap the two stacked panels; Next also validates the first step and writes
 * it to the option, and Finish checks the economic properties and calls Save. A comparison option
 * picked in the top combo fills the Compare Value column of all three grids, while per-grid
 * one-shot timers and Shift-key flags move focus back to editable cells and a floating button
 * opens a schedule wizard over schedule-typed cells.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using Action = MELTEBEX.BEopt.ObjLibCS.Action;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using Measure = MELTEBEX.BEopt.ObjLibCS.Measure;
using MessageBox = System.Windows.Forms.MessageBox;
using TextBox = System.Windows.Forms.TextBox;
using Timer = System.Windows.Forms.Timer;
using ToolTip = System.Windows.Forms.ToolTip;
using static MELTEBEX.BEopt.BEoptCommon.CommonMethods;
using static MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm;

namespace MELTEBEX.BEopt.UICS
{
    public partial class OptionEditor : Form
    {
        /// <summary>
        /// Private forwarders to CommonMethods. As class members they are found before the same
        /// names brought in by the using static directive, so calls in this class bind here first.
        /// </summary>
        private static string ToBEoptString(object obj) => CommonMethods.ToBEoptString(obj);
        private static string SetToolTipTextWidth(string text, int maxWidth) => CommonMethods.SetToolTipTextWidth(text, maxWidth);

        /// <summary>
        /// Column ordinals shared by all three grids. They match the order given to
        /// Columns.AddRange in InitializeComponent (Name, Units, Help image, Value, Compare Value),
        /// so reordering the designer's columns means changing these values too.
        /// </summary>
        private const int NAME_COL_ORD = 0;
        private const int UNIT_COL_ORD = 1;
        private const int HELP_COL_ORD = 2;
        private const int VALUE_COL_ORD = 3;
        private const int COMP_VAL_COL_ORD = 4;

        /// <summary>
        /// _option is the option being edited; every grid edit writes straight into it. _baseOption
        /// is only handed to ReRunRules when Next finds the option's rules dirty.
        /// </summary>
        private readonly Option _option, _baseOption;
        /// <summary>
        /// True while the pointer is over Cancel or Help, since both buttons use the same enter and
        /// leave handlers. Name validation and the grids' end-edit handlers skip their checks while
        /// it is set, so a blocking message box cannot stop the user from cancelling.
        /// </summary>
        private bool _mouseInCancelButton;
        private readonly ToolTip _tip = new ToolTip();
        /// <summary>
        /// One entry per pair of option type and physical property type in the category, seeded
        /// with empty text in the constructor. It keeps values typed under one option type so they
        /// come back when the user switches to another type and then back again.
        /// </summary>
        private readonly IList<SavedPropValue> SavedPropValues = new List<SavedPropValue>();
        /// <summary>
        /// A separate tooltip that is shown and hidden by hand for Help column cells, kept apart
        /// from _tip, which holds the fixed tooltips of the checkboxes and buttons.
        /// </summary>
        private readonly ToolTip _gridTip = new ToolTip();
        /// <summary>
        /// Set only at the end of a constructor that ran without error. PnlAll_Resize ignores
        /// resize events until then, including those raised while InitializeComponent lays out the
        /// form.
        /// </summary>
        private readonly bool IsFormConstructed;
        /// <summary>
        /// Raised briefly by BtnNavigate_Click while it selects an invalid cell, so a CellEndEdit
        /// raised by that selection still stores the value but skips its own message box.
        /// </summary>
        private bool _supressPropValidationCheck;
        /// <summary>
        /// null while the comparison combo shows its placeholder; otherwise the same-category
        /// option whose values fill the Compare Value columns.
        /// </summary>
        private Option _compareOption;
        /// <summary>
        /// Read-only flags for the three grids. When one is set, the matching CellEndEdit handler
        /// returns before writing anything to the model; the cell colors set during population only
        /// decide whether the editing text box is read-only.
        /// </summary>
        private bool IsGridReadOnly;
        private bool IsOptEcoPropGridReadOnly;
        private bool IsMeasEcoPropGridReadOnly;
        /// <summary>
        /// True while Shift is held in an editing control of the matching grid. The focus-reset
        /// timers read these flags to tell a Shift+Tab, which should move back a row, from a
        /// forward Tab.
        /// </summary>
        private bool _backTab;
        private bool _optBackTab;
        private bool _measBackTab;
        /// <summary>
        /// Set by BtnEditSchedule_Click while it ends and restarts editing of the same cell, so
        /// DgvProperties_CellEndEdit leaves the schedule button visible during that cycle.
        /// </summary>
        private bool _updatingSchedule;

        /// <summary>
        /// Font is assigned before InitializeComponent so the designer's controls pick it up.
        /// BaseOption is optional and is only passed on when rules are re-run. Construction errors
        /// are shown rather than thrown, which leaves IsFormConstructed false.
        /// </summary>
        public OptionEditor(Option OptionToEdit, Font parentFont, Option BaseOption = null)
        {
            Font = parentFont;
            InitializeComponent();
            try
            {
                // Making the schedule button a child of the grid puts it in grid coordinates,
                // which is the frame GetCellDisplayRectangle returns when the button is placed
                // over a cell.
                dgvProperties.Controls.Add(btnEditSchedule);
                _baseOption = BaseOption;
                _option = OptionToEdit;
                _tip.SetToolTip(chkSaveToLibrary, "Check this box if you only want the option to appear in the current project.");
                _tip.SetToolTip(chkIsNewProjectDefault,
                    "Check this box if you want the option to be available in all new projects you create.");
                _tip.SetToolTip(btnEditSchedule, "Schedule wizard");
                Text = @"Option Editor - " + OptionToEdit.Category.Name;

                //Save Initial Physical Property Values
                foreach (var optType in _option.Category.OptionTypes)
                {
                    // Seeding every pair with empty text means the restore loop in
                    // PopulatePhysPropGrids finds an entry for each property of the current type,
                    // even before the user types anything.
                    foreach (var propType in optType.PhysicalPropertyTypes)
                    {
                        SavedPropValues.Add(new SavedPropValue(optType.OptionTypeId, propType.PropertyTypeId, string.Empty));
                    }
                }
                IsFormConstructed = true;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Fills the header controls, settles the option type, sets the banner and builds the
        /// physical property grid. The two economic grids are not built here; BtnNavigate_Click
        /// builds them when step two is first shown.
        /// </summary>
        private void OptionEditor_Load(object sender, EventArgs e)
        {
            try
            {
                // The wait cursor is reset at the end of the try block; after an exception it is
                // left to the error display.
                Cursor.Current = Cursors.WaitCursor;

                // The economic panel is moved onto the properties panel so Next and Previous only
                // need to toggle Visible on the two panels.
                pnlEcoProps.Left = pnlProperties.Left;
                pnlEcoProps.Top = pnlProperties.Top;

                txtName.Text = _option.Name;
                // The checkbox reads "Temporary Option (not saved to library)", so its state is
                // the inverse of SaveToLibrary: a library option shows unchecked.
                chkSaveToLibrary.CheckState = _option.SaveToLibrary ? CheckState.Unchecked : CheckState.Checked;
                // The handler is detached while the initial state is set so loading cannot raise
                // its "can't uncheck" message box.
                chkIsNewProjectDefault.CheckedChanged -= ChkIsNewProjectDefault_CheckedChanged;
                chkIsNewProjectDefault.CheckState = _option.IsNewProjectDefault ? CheckState.Checked : CheckState.Unchecked;
                chkIsNewProjectDefault.CheckedChanged += ChkIsNewProjectDefault_CheckedChanged;
                // Index 0 is the placeholder item; ChangeComparisonOption treats any index below 1
                // as no comparison option.
                cbComparisonOption.Items.Add("<No Option Selected>");
                // Other options of the same category are listed by name in DisplayOrder. An option
                // without a type yet gets only the placeholder, so no comparison is possible for
                // it.
                if (_option.OptionType != null)
                {
                    foreach (var optName in BEoptProject.AllOptions
                        .Where(o => o.CategoryId == _option.CategoryId && o.ID != _option.ID)
                            .OrderBy(o => o.DisplayOrder)
                            .Select(o => o.Name)
                            .ToList())
                    {
                        cbComparisonOption.Items.Add(optName);
                    }
                }
                cbComparisonOption.SetDropDownWidth();
                // Setting DataSource and SelectedItem raise SelectedIndexChanged, whose handler
                // saves grid values and rebuilds the grid, so it is detached until the selection
                // is settled.
                cbOptionType.SelectedIndexChanged -= CbOptionType_SelectedIndexChanged;
                // A type named "None" is offered only when the option already has that type;
                // otherwise it is filtered out. Both lists are sorted by type name.
                if (_option.OptionType?.Name != "None")
                {
                    cbOptionType.DataSource = _option.Category.OptionTypes.Where(ot => ot.Name != "None").OrderBy(ot => ot.Name).ToList();
                }
                else
                {
                    cbOptionType.DataSource = _option.Category.OptionTypes.OrderBy(ot => ot.Name).ToList();
                }
                // With a single choice the type combo and its label are hidden, and an option
                // without a type receives that single type.
                if (cbOptionType.Items.Count == 1)
                {
                    cbOptionType.Visible = false;
                    lblOptionType.Visible = false;
                    if (_option.OptionType == null)
                    {
                        _option.OptionTypeId = ((OptionType)cbOptionType.Items[0]).OptionTypeId;
                    }
                }
                // Fallback for an option still without a type: the first non-"None" type in the
                // category's own order, or the default id when the category has none.
                if (_option.OptionType == null)
                {
                    _option.OptionTypeId = _option.Category.OptionTypes.Cast<OptionType>().Where(ot => ot.Name != "None").Select(ot => ot.OptionTypeId).FirstOrDefault();
                }
                cbOptionType.SelectedItem = _option.OptionType;
                cbOptionType.SelectedIndexChanged += CbOptionType_SelectedIndexChanged;
                // Banner precedence: use in a case with output wins over being a system option,
                // and user-defined options without output hide the banner.
                if (_option.UsedInCaseWithOutput)
                {
                    txtBanner.Visible = true;
                    txtBanner.Text = "This option is used in a case with output so some values can't be changed.  Clear the output to edit it.";
                }
                else if (!_option.IsUserDefined)
                {
                    txtBanner.Visible = true;
                    txtBanner.Text = "This is a system option.  Some values can't be changed.";
                }
                else
                {
                    txtBanner.Visible = false;
                }
                // Passing true hides the grid and its label while rows are built;
                // PopulatePhysPropGrids shows them again only when at least one row was added.
                PopulatePhysPropGrids(true);
                //Configure Grids
                dgvProperties.Columns[VALUE_COL_ORD].HeaderText = "Value";
                // These column defaults repeat the designer's colors and headers.
                // PopulatePhysPropGrids also sets per-cell styles on every row it adds, and those
                // take precedence over the column defaults.
                dgvProperties.Columns[VALUE_COL_ORD].DefaultCellStyle.BackColor = SystemColors.Window;
                dgvProperties.Columns[VALUE_COL_ORD].DefaultCellStyle.SelectionBackColor = SystemColors.Window;
                dgvProperties.Columns[COMP_VAL_COL_ORD].HeaderText = "Compare Value";
                dgvProperties.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.BackColor = Color.Moccasin;
                dgvProperties.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.SelectionBackColor = Color.Moccasin;
                dgvOptEcoProps.Columns[VALUE_COL_ORD].HeaderText = "Value";
                dgvOptEcoProps.Columns[VALUE_COL_ORD].DefaultCellStyle.BackColor = SystemColors.Window;
                dgvOptEcoProps.Columns[VALUE_COL_ORD].DefaultCellStyle.SelectionBackColor = SystemColors.Window;
                dgvOptEcoProps.Columns[COMP_VAL_COL_ORD].HeaderText = "Compare Value";
                dgvOptEcoProps.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.BackColor = Color.Moccasin;
                dgvOptEcoProps.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.SelectionBackColor = Color.Moccasin;
                dgvMeasureEcoProps.Columns[VALUE_COL_ORD].HeaderText = "Value";
                dgvMeasureEcoProps.Columns[VALUE_COL_ORD].DefaultCellStyle.BackColor = SystemColors.Window;
                dgvMeasureEcoProps.Columns[VALUE_COL_ORD].DefaultCellStyle.SelectionBackColor = SystemColors.Window;
                dgvMeasureEcoProps.Columns[COMP_VAL_COL_ORD].HeaderText = "Compare Value";
                dgvMeasureEcoProps.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.BackColor = Color.Moccasin;
                dgvMeasureEcoProps.Columns[COMP_VAL_COL_ORD].DefaultCellStyle.SelectionBackColor = Color.Moccasin;
                // System options and options used in a case with output cannot have physical
                // values written back from the grid. Otherwise the first row's Value cell becomes
                // current so editing can start there.
                IsGridReadOnly = !_option.IsUserDefined || _option.UsedInCaseWithOutput;
                if (!IsGridReadOnly && dgvProperties.Rows.Count > 0)
                {
                    dgvProperties.CurrentCell = dgvProperties.Rows[0].Cells[VALUE_COL_ORD];
                }
                // The material-cost grid is locked only by use in a case with output, so system
                // options can still receive cost edits.
                IsOptEcoPropGridReadOnly = _option.UsedInCaseWithOutput;
                if (!IsOptEcoPropGridReadOnly && dgvProperties.Rows.Count > 0)
                {
                    dgvProperties.CurrentCell = dgvProperties.Rows[0].Cells[VALUE_COL_ORD];
                }

                //Configure checkboxes
                txtName.ReadOnly = !_option.IsUserDefined;
                // Focus goes to the name box only when it is editable, which is the case for
                // user-defined options.
                if (!txtName.ReadOnly)
                {
                    txtName.Focus();
                    txtName.Select();
                }
                // Option type and library scope can change only for user-defined options that are
                // not yet used in a case with output.
                cbOptionType.Enabled = !_option.UsedInCaseWithOutput && _option.IsUserDefined;
                chkSaveToLibrary.Enabled = !_option.UsedInCaseWithOutput && _option.IsUserDefined;
                // The new-projects checkbox only applies to library options; an option required by
                // the project shows it but cannot change it. For temporary options it is hidden
                // and cleared without firing its handler.
                if (_option.SaveToLibrary)
                {
                    chkIsNewProjectDefault.Visible = true;
                    chkIsNewProjectDefault.Enabled = !_option.IsRequiredByProject;
                }
                else
                {
                    chkIsNewProjectDefault.Visible = false;
                    chkIsNewProjectDefault.CheckedChanged -= ChkIsNewProjectDefault_CheckedChanged;
                    chkIsNewProjectDefault.Checked = false;
                    chkIsNewProjectDefault.CheckedChanged += ChkIsNewProjectDefault_CheckedChanged;
                }

                // Sizing runs after the grid is populated because the economic grid sizes depend
                // on the category's types and the measure list.
                SetPhysicalPropertiesGridsHeight();
                SetEconomicPropertiesGridsHeight();
                SetMeasureEcoPropGridWidth();

                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Only a Cancel result can be stopped. When the option is dirty, new, deleted or has
        /// changed economic properties, the user is asked, and any answer other than Yes keeps the
        /// form open. Finish sets OK and passes straight through, and after a fatal application
        /// error no prompt is shown.
        /// </summary>
        private void OptionEditor_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                if (ApplicationInfo.FatalErrorOccurred) return;

                if (DialogResult == DialogResult.Cancel)
                {
                    if (_option.IsDirty || _option.IsNew || _option.IsDeleted || _option.HasDirtyEconomicProperties)
                    {
                        if (MessageBox.Show("Are you sure you want to discard your changes?",
                            "Cancel Option Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes) e.Cancel = true;
                    }
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Both stacked panels follow pnlAll with a 6 px vertical and 12 px horizontal margin; for
        /// example, pnlAll at 811 by 401 gives panels of 799 by 395, the designer size. Grid
        /// heights and the labor grid width are then recomputed for the new size.
        /// </summary>
        private void PnlAll_Resize(object sender, EventArgs e)
        {
            try
            {
                if (!IsFormConstructed) return;

                pnlEcoProps.Height = pnlAll.Height - 6;
                pnlProperties.Height = pnlAll.Height - 6;
                pnlEcoProps.Width = pnlAll.Width - 12;
                pnlProperties.Width = pnlAll.Width - 12;
                SetPhysicalPropertiesGridsHeight();
                SetEconomicPropertiesGridsHeight();
                SetMeasureEcoPropGridWidth();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Checked means temporary: the new-projects box is hidden and cleared silently, because
        /// only library options can be new-project defaults. Unchecking only shows the box again
        /// and does not restore a previous state. The model itself is updated later in
        /// BtnNavigate_Click.
        /// </summary>
        private void ChkSaveToLibrary_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                if (!chkSaveToLibrary.Checked)
                {
                    chkIsNewProjectDefault.Visible = true;
                }
                else
                {
                    chkIsNewProjectDefault.Visible = false;
                    chkIsNewProjectDefault.CheckedChanged -= ChkIsNewProjectDefault_CheckedChanged;
                    chkIsNewProjectDefault.Checked = false;
                    chkIsNewProjectDefault.CheckedChanged += ChkIsNewProjectDefault_CheckedChanged;
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        // Physical Properties Grid

        private void TmrResetFocus_Tick(object sender, EventArgs e)
        {
            // Each focus-reset timer is one-shot and stops on its first tick. The work is deferred
            // from CellEnter because setting CurrentCell from inside CellEnter makes the
            // DataGridView raise a reentrant-call error.
            tmrResetFocus.Stop();
            if (dgvProperties.CurrentCell != null)
            {
                if (dgvProperties.CurrentCell.RowIndex > -1)
                {
                    // With Shift held, Shift+Tab from a Value cell lands on the Help cell of the
                    // same row; focus then jumps to the previous row's last editable cell, which
                    // is Compare Value when that column is shown and Value otherwise. On row 0 the
                    // forward branch runs instead.
                    if (_backTab && dgvProperties.CurrentCell.RowIndex > 0)
                    {
                        if (dgvProperties.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            if (dgvProperties.Columns[COMP_VAL_COL_ORD].Visible)
                            {
                                dgvProperties.CurrentCell = dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex - 1].Cells[COMP_VAL_COL_ORD];
                            }
                            else
                            {
                                dgvProperties.CurrentCell = dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex - 1].Cells[VALUE_COL_ORD];
                            }
                        }
                    }
                    else
                    {
                        // A forward move that lands on Name, Units or Help is moved to Value on
                        // the same row. For example, Tab from the last visible column of row 2
                        // enters Name of row 3 and ends on Value of row 3.
                        if (dgvProperties.CurrentCell.ColumnIndex != VALUE_COL_ORD && dgvProperties.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            dgvProperties.CurrentCell = dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex].Cells[VALUE_COL_ORD];
                        }
                    }
                }
            }
        }

        // Option Economic Properties Grid

        private void TmrEcoPropResetFocus_Tick(object sender, EventArgs e)
        {
            // The same one-shot focus correction as TmrResetFocus_Tick, applied to the
            // material-cost grid and driven by _optBackTab.
            tmrOptEcoPropResetFocus.Stop();
            if (dgvOptEcoProps.CurrentCell != null)
            {
                if (dgvOptEcoProps.CurrentCell.RowIndex > -1)
                {
                    if (_optBackTab && dgvOptEcoProps.CurrentCell.RowIndex > 0)
                    {
                        if (dgvOptEcoProps.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            if (dgvOptEcoProps.Columns[COMP_VAL_COL_ORD].Visible)
                            {
                                dgvOptEcoProps.CurrentCell = dgvOptEcoProps.Rows[dgvOptEcoProps.CurrentCell.RowIndex - 1].Cells[COMP_VAL_COL_ORD];
                            }
                            else
                            {
                                dgvOptEcoProps.CurrentCell = dgvOptEcoProps.Rows[dgvOptEcoProps.CurrentCell.RowIndex - 1].Cells[VALUE_COL_ORD];
                            }
                        }
                    }
                    else
                    {
                        if (dgvOptEcoProps.CurrentCell.ColumnIndex != VALUE_COL_ORD && dgvOptEcoProps.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            dgvOptEcoProps.CurrentCell = dgvOptEcoProps.Rows[dgvOptEcoProps.CurrentCell.RowIndex].Cells[VALUE_COL_ORD];
                        }
                    }
                }
            }
        }

        // Measure Economic Properties Grid

        private void TmrMeasPropResetFocus_Tick(object sender, EventArgs e)
        {
            // The same one-shot focus correction, applied to the labor-cost grid and driven by
            // _measBackTab.
            tmrMeasEcoPropResetFocus.Stop();
            if (dgvMeasureEcoProps.CurrentCell != null)
            {
                if (dgvMeasureEcoProps.CurrentCell.RowIndex > -1)
                {
                    if (_measBackTab && dgvMeasureEcoProps.CurrentCell.RowIndex > 0)
                    {
                        if (dgvMeasureEcoProps.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            if (dgvMeasureEcoProps.Columns[COMP_VAL_COL_ORD].Visible)
                            {
                                dgvMeasureEcoProps.CurrentCell = dgvMeasureEcoProps.Rows[dgvMeasureEcoProps.CurrentCell.RowIndex - 1].Cells[COMP_VAL_COL_ORD];
                            }
                            else
                            {
                                dgvMeasureEcoProps.CurrentCell = dgvMeasureEcoProps.Rows[dgvMeasureEcoProps.CurrentCell.RowIndex - 1].Cells[VALUE_COL_ORD];
                            }
                        }
                    }
                    else
                    {
                        if (dgvMeasureEcoProps.CurrentCell.ColumnIndex != VALUE_COL_ORD && dgvMeasureEcoProps.CurrentCell.ColumnIndex != COMP_VAL_COL_ORD)
                        {
                            dgvMeasureEcoProps.CurrentCell = dgvMeasureEcoProps.Rows[dgvMeasureEcoProps.CurrentCell.RowIndex].Cells[VALUE_COL_ORD];
                        }
                    }
                }
            }
        }

        private void TmrRefreshEcoPropGrids_Tick(object sender, EventArgs e)
        {
            // Disabling first makes each enabling of the timer produce a single comparison
            // refresh.
            tmrRefreshEcoPropGrids.Enabled = false;
            ChangeComparisonOption();
        }

        #region "Name"
        /// <summary>
        /// A name already used by another option of the category cancels validation and keeps focus
        /// in the box. ReferenceEquals excludes the option being edited, so keeping its own name
        /// passes. The check is skipped while the pointer is over Cancel or Help so those buttons
        /// stay reachable.
        /// </summary>
        private void TxtName_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                if (!_mouseInCancelButton)
                {
                    if (_option.Category.Options.Where(o => o.Name == txtName.Text && !ReferenceEquals(o, _option)).Select(o => o.ID).Count() > 0)
                    {
                        MessageBox.Show("The name you entered is already in use by another option.", "Option Name Conflict");
                        e.Cancel = true;
                    }
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// The test reads the model's IsNewProjectDefault, not the checkbox, so it only acts for
        /// options already marked as new-project defaults. If such an option is its category's
        /// new-construction or retrofit default, the box is re-checked with the handler detached
        /// and a message explains why. Other changes reach the model only in BtnNavigate_Click.
        /// </summary>
        private void ChkIsNewProjectDefault_CheckedChanged(object sender, EventArgs e)
        {
            if (_option.IsNewProjectDefault)
            {
                if (_option.Category.NewConstructionDefaultOptionId == _option.ID || _option.Category.RetrofitDefaultOptionId == _option.ID)
                {
                    chkIsNewProjectDefault.CheckedChanged -= ChkIsNewProjectDefault_CheckedChanged;
                    chkIsNewProjectDefault.Checked = true;
                    chkIsNewProjectDefault.CheckedChanged += ChkIsNewProjectDefault_CheckedChanged;
                    MessageBox.Show(
                        "You can't uncheck 'In New Projects' while the option is used as a New Construction or Pre-Retrofit default.", "Can't Change Setting");
                }
            }
        }
        #endregion

        #region "Properties"
        /// <summary>
        /// Resolves the comparison option from the combo text by name within the category, then
        /// rebuilds all three grids so the Value and Compare Value columns agree. Before step two,
        /// the labor combo has no selection, so the labor grid is only cleared.
        /// </summary>
        private void ChangeComparisonOption()
        {
            Cursor.Current = Cursors.WaitCursor;
            if (cbComparisonOption.SelectedIndex < 1)
            {
                _compareOption = null;
            }
            else
            {
                // A name that is not found gives null, which then behaves like no comparison
                // option.
                _compareOption = _option.Category.Options.Where(o => o.Name == cbComparisonOption.SelectedItem.ToString()).FirstOrDefault();
            }
            PopulatePhysPropGrids();
            RePopulateOptionEcoPropGrid();
            RePopulateMeasureEcoPropGrid((Measure)cbMeasure.SelectedItem);
            SetPhysicalPropertiesGridsHeight();
            Cursor.Current = Cursors.Default;
        }

        private void CbComparisonOption_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                ChangeComparisonOption();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// The comparison combo is owner-drawn. Index -1, which occurs when nothing is selected,
        /// draws item 0, the placeholder. Selected items use white text over the background drawn
        /// by DrawBackground, others black.
        /// </summary>
        private void CbComparisonOption_DrawItem(object sender, DrawItemEventArgs e)
        {
            int index = e.Index >= 0 ? e.Index : 0;
            e.DrawBackground();
            Brush myBrush = Brushes.Black;
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                myBrush = Brushes.White;
            }
            e.Graphics.DrawString(cbComparisonOption.Items[index].ToString(), e.Font, myBrush, e.Bounds, StringFormat.GenericDefault);
            e.DrawFocusRectangle();
        }

        // OptionType
        private void CbOptionType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selecting the same type does nothing. Otherwise the grid still shows the old type's
            // rows, so their values are stored in SavedPropValues under the old OptionTypeId
            // before OptionTypeId changes. The grid is then rebuilt for the new type, which
            // restores any values saved earlier for it.
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                if (!ReferenceEquals(_option.OptionType, ((OptionType)cbOptionType.SelectedItem)))
                {
                    Cursor.Current = Cursors.WaitCursor;
                    foreach (DataGridViewRow row in dgvProperties.Rows)
                    {
                        foreach (PhysicalPropertyType physpropType in _option.OptionType.PhysicalPropertyTypes)
                        {
                            // Rows are matched to property types by the text in the Name column;
                            // the inner breaks stop at the first matching type and the first
                            // matching saved entry.
                            if (physpropType.Name == row.Cells[NAME_COL_ORD].Value.ToString())
                            {
                                foreach (var Svd in SavedPropValues)
                                {
                                    if (Svd.OptTypeID == _option.OptionType.OptionTypeId && Svd.PropTypeID == physpropType.PropertyTypeId)
                                    {
                                        // A null cell is stored as empty text, which the restore
                                        // loop later writes back as a blank value.
                                        if (row.Cells[VALUE_COL_ORD].Value != null)
                                        {
                                            Svd.Value = row.Cells[VALUE_COL_ORD].Value.ToString();
                                        }
                                        else
                                        {
                                            Svd.Value = string.Empty;
                                        }
                                        break;
                                    }
                                }
                                break;
                            }
                        }
                    }
                    _option.OptionTypeId = ((OptionType)cbOptionType.SelectedItem).OptionTypeId;
                    PopulatePhysPropGrids();
                    SetPhysicalPropertiesGridsHeight();
                    Cursor.Current = Cursors.Default;
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        #endregion

        #region "Labor"
        // Measures
        private void CbMeasure_DrawItem(object sender, DrawItemEventArgs e)
        {
            // Owner-draw for the labor combo. Nothing is drawn for index -1 or for items that are
            // not Measure objects; otherwise the item's text is drawn on system highlight or
            // window colors depending on selection.
            try
            {
                if (e.Index < 0) return;
                var curMeasure = cbMeasure.Items[e.Index] as Measure;
                if (curMeasure != null)
                {
                    var F = cbMeasure.Font;
                    Brush B, T;
                    if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                    {
                        B = SystemBrushes.Highlight;
                        T = SystemBrushes.HighlightText;
                    }
                    else
                    {
                        B = SystemBrushes.Window;
                        T = SystemBrushes.WindowText;
                    }
                    e.Graphics.FillRectangle(B, e.Bounds);
                    e.Graphics.DrawString(curMeasure.ToString(), F, T, e.Bounds);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void CbMeasure_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                Cursor.Current = Cursors.WaitCursor;
                // The labor grid is locked when the selected measure is used in a case with
                // output; the flag is checked by DgvMeasureEcoProps_CellEndEdit.
                IsMeasEcoPropGridReadOnly = ((Measure)cbMeasure.SelectedItem).UsedInCaseWithOutput;
                if (!IsMeasEcoPropGridReadOnly && dgvMeasureEcoProps.Rows.Count > 0)
                {
                    dgvMeasureEcoProps.CurrentCell = dgvMeasureEcoProps.Rows[0].Cells[VALUE_COL_ORD];
                }
                // The grid is rebuilt from the newly selected measure's economic properties and,
                // when a comparison option is set, the matching comparison measure.
                RePopulateMeasureEcoPropGrid((Measure)cbMeasure.SelectedItem);
                // The tooltip repeats the selected text, which can be wider than the combo.
                _tip.SetToolTip(cbMeasure, cbMeasure.Text);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        #endregion

        // Cancel
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                // Setting Cancel before Close routes through OptionEditor_FormClosing, which may
                // ask and keep the form open.
                DialogResult = DialogResult.Cancel;
                Close();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// The Help button uses these two handlers as well, so both buttons bypass validation while
        /// hovered.
        /// </summary>
        private void BtnCancel_MouseEnter(object sender, EventArgs e)
        {
            _mouseInCancelButton = true;
        }

        private void BtnCancel_MouseLeave(object sender, EventArgs e)
        {
            _mouseInCancelButton = false;
        }

        // HELP
        private void BtnHelp_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                GoToHelp("inputs.html#option-editor");
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }


        // Next
        private void BtnNavigate_Click(object sender, EventArgs e)
        {
            // Next validates step one, writes it to the option and shows step two; Previous only
            // swaps the panels back and keeps all edits on the option. The button's text holds the
            // step: "Next" on step one and "Previous" on step two.
            PhysicalProperty phProp;
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                phProp = null;
                // Pending focus-reset timers are stopped so a late tick cannot move CurrentCell
                // after the panels swap.
                tmrResetFocus.Stop();
                tmrOptEcoPropResetFocus.Stop();
                tmrMeasEcoPropResetFocus.Stop();
                if (btnNavigate.Text == "Next")
                {
                    Cursor.Current = Cursors.WaitCursor;
                    // System options skip validation and all model updates here; they go straight
                    // to the new-projects update and the panel swap.
                    if (_option.IsUserDefined)
                    {
                        if (String.IsNullOrEmpty(txtName.Text))
                        {
                            Cursor.Current = Cursors.Default;
                            MessageBox.Show("You must enter a name for the option.", "Option Name not set");
                            txtName.Focus();
                            return;
                        }
                        if (_option.OptionType == null)
                        {
                            Cursor.Current = Cursors.Default;
                            MessageBox.Show("You must select an Option Type for the option.", "Option Type not set");
                            cbOptionType.Focus();
                            return;
                        }
                        // When the model reports a missing value, focus goes to the first grid row
                        // whose property is empty. If no row shows one, for example because the
                        // empty property is hidden from the grid, a general message is shown
                        // instead.
                        if (!_option.AreAllPhysicalPropertiesPopulated)
                        {
                            Cursor.Current = Cursors.Default;
                            foreach (DataGridViewRow row in dgvProperties.Rows)
                            {
                                phProp = GetPhysicalPropertyForRow(row);
                                if (phProp != null && String.IsNullOrEmpty(phProp.Value))
                                {
                                    Cursor.Current = Cursors.Default;
                                    MessageBox.Show("Property '" + phProp.PhysicalPropertyType.Name +
                                                    "' is missing a value.  You must assign it a valid value before proceeding.", "Property Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    dgvProperties.Focus();
                                    // Selecting the cell can end the current edit; the flag makes
                                    // that CellEndEdit store the value without showing a second
                                    // message box.
                                    _supressPropValidationCheck = true;
                                    row.Cells[VALUE_COL_ORD].Selected = true;
                                    _supressPropValidationCheck = false;
                                    return;
                                }
                            }
                            MessageBox.Show("You must enter a value for each property.", "Missing Property Values");
                            return;
                        }
                        foreach (DataGridViewRow row in dgvProperties.Rows)
                        {
                            phProp = GetPhysicalPropertyForRow(row);
                            // Rows are checked in grid order, and the first failure gets focus. NA
                            // is rejected for editable properties before the property's own
                            // validation runs, so it fails even if that validation would accept
                            // it.
                            if (phProp != null && phProp.IsEditable && phProp.Value.ToUpper() == "NA")
                            {
                                Cursor.Current = Cursors.Default;
                                MessageBox.Show("Property '" + phProp.PhysicalPropertyType.Name +
                                                "' is not valid.  You must assign it a valid value before proceeding." + Environment.NewLine + Environment.NewLine + "NA is not a valid property value.",
                                                    "Property Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                dgvProperties.Focus();
                                _supressPropValidationCheck = true;
                                row.Cells[VALUE_COL_ORD].Selected = true;
                                _supressPropValidationCheck = false;
                                return;
                            }
                            if (phProp != null && !phProp.IsPropertyValueValid)
                            {
                                Cursor.Current = Cursors.Default;
                                MessageBox.Show("Property '" + phProp.PhysicalPropertyType.Name +
                                                "' is not valid.  You must assign it a valid value before proceeding." + Environment.NewLine + Environment.NewLine +
                                                    phProp.PropertyValidationErrors, "Property Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                dgvProperties.Focus();
                                _supressPropValidationCheck = true;
                                row.Cells[VALUE_COL_ORD].Selected = true;
                                _supressPropValidationCheck = false;
                                return;
                            }
                        }
                        // The name is assigned only when it differs, so an unchanged name is not
                        // written to the option.
                        if (_option.Name != txtName.Text)
                        {
                            _option.Name = txtName.Text;
                        }
                        // Checked (temporary) means project only: SaveToLibrary becomes false and
                        // SaveToProject true. Unchecked turns SaveToLibrary on and leaves
                        // SaveToProject as it is.
                        if (chkSaveToLibrary.CheckState == CheckState.Checked)
                        {
                            if (_option.SaveToLibrary || !_option.SaveToProject)
                            {
                                _option.SaveToLibrary = false;
                                _option.SaveToProject = true;
                            }
                        }
                        if (chkSaveToLibrary.CheckState == CheckState.Unchecked)
                        {
                            if (!_option.SaveToLibrary) _option.SaveToLibrary = true;
                        }
                        // After rules are re-run, the measure combo and the material-cost grid are
                        // cleared so the code below rebuilds them from the updated option.
                        if (_option.IsRuleDirty)
                        {
                            _option.ReRunRules(_baseOption);
                            cbMeasure.Items.Clear();
                            dgvOptEcoProps.Rows.Clear();
                        }
                        // If the measures are not valid after that, step two is not shown.
                        if (!_option.AreMeasuresValid)
                        {
                            Cursor.Current = Cursors.Default;
                            MessageBox.Show("Your changes could not be saved due to a system error.  Please report this problem to the BEopt development team.", "Error Saving Changes");
                            return;
                        }
                    }
                    // The condition groups as (checked, library option and not yet default) to set
                    // the flag, and as (unchecked and currently default) or (not a library option)
                    // to clear it, so temporary options never stay new-project defaults.
                    if (chkIsNewProjectDefault.CheckState == CheckState.Checked && _option.SaveToLibrary && !_option.IsNewProjectDefault)
                    {
                        _option.IsNewProjectDefault = true;
                    }
                    if (chkIsNewProjectDefault.CheckState == CheckState.Unchecked && _option.IsNewProjectDefault || (!_option.SaveToLibrary))
                    {
                        _option.IsNewProjectDefault = false;
                    }
                    btnNavigate.Text = "Previous";
                    btnOK.Visible = true;
                    pnlProperties.Visible = false;
                    pnlEcoProps.Visible = true;
                    // Both step-two lists are built only when empty, which happens on the first
                    // Next and again after rules were re-run.
                    if (dgvOptEcoProps.Rows.Count == 0)
                    {
                        RePopulateOptionEcoPropGrid();
                    }

                    if (cbMeasure.Items.Count == 0)
                    {
                        // The listed measures are those not deleted, having an action, and either
                        // leading to this option or having a Replace action. Measures without a
                        // before-option come first, then they are ordered by action type name,
                        // then by before-option and after-option display order.
                        foreach (var measure in _option.AssociatedMeasures
                            .Where(ms => !ms.IsDeleted && ms.ActionId != 0 &&
                            (ms.AfterOptionId == _option.ID || ms.Action.ActionTypeId == (int)Action.ActionTypes.Replace))
                            .OrderBy(ms => ms.BeforeOptionId == Guid.Empty ? 1 : 2)
                            .ThenBy(ms => ms.Action == null ? string.Empty : ms.Action.ActionType.Name)
                            .ThenBy(ms => ms.BeforeOptionId == Guid.Empty ? 0 : ms.BeforeOption.DisplayOrder)
                            .ThenBy(ms => ms.AfterOption.DisplayOrder)
                            .ToList())
                        {
                            cbMeasure.Items.Add(measure);
                        }
                        cbMeasure.SetDropDownWidth();
                    }
                    // Selecting the first measure raises CbMeasure_SelectedIndexChanged, which
                    // fills the labor grid.
                    if (cbMeasure.SelectedIndex == -1 && cbMeasure.Items.Count > 0)
                    {
                        cbMeasure.SelectedIndex = 0;
                    }
                    Cursor.Current = Cursors.Default;
                }
                else
                {
                    btnNavigate.Text = "Next";
                    btnOK.Visible = false;
                    pnlProperties.Visible = true;
                    pnlEcoProps.Visible = false;
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }


        // Finish
        private void BtnOK_Click(object sender, EventArgs e)  // Finish Button
        {
            // Finish checks that every required economic property has a value, applies the name
            // from the header box (visible on both steps), saves the option and sets DialogResult
            // to OK, which closes the modal form. Step-one validation is not repeated here.
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                Cursor = Cursors.WaitCursor;
                if (!IsOptionValid())
                {
                    Cursor = Cursors.Default;
                    return;
                }
                if (_option.Name != txtName.Text)
                {
                    _option.Name = txtName.Text;
                }
                _option.Save();
                Cursor = Cursors.Default;
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Opens the schedule wizard for the current cell's property. It passes the cell text,
        /// units, data type, option and property names, a read-only flag taken from the gray text
        /// color, and comparison schedules from the project. On OK the returned text goes into the
        /// cell, and editing is ended and restarted on the same cell.
        /// </summary>
        private void BtnEditSchedule_Click(object sender, EventArgs e)
        {
            PhysicalPropertyType type = GetPhysicalPropertyForRow(dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex]).PhysicalPropertyType;
            IDictionary<Tuple<string, string>, string> comparisonData = BEoptProject.GetComparisonSchedules(type, _option);
            ScheduleWizardForm createForm = new ScheduleWizardForm(
                Font,
                dgvProperties.CurrentCell.Value.ToString(),
                dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex].Cells[UNIT_COL_ORD].Value.ToString(),
                type.DataType,
                _option.Name,
                type.Name,
                dgvProperties.CurrentCell.Style.ForeColor == SystemColors.GrayText,
                false,
                string.Empty,
                null,
                null,
                null,
                comparisonData);
            if (createForm.ShowDialog(this) == DialogResult.OK)
            {
                dgvProperties.CurrentCell.Value = createForm.GetScheduleText();
                // The open editor shows the new text too (Mono's EndEdit commits what the editor shows).
                dgvProperties.RefreshEdit();
                // Ending the edit would normally hide the button in CellEndEdit; the flag keeps it
                // visible. Clearing CurrentCell and setting it back makes the grid enter the cell
                // again before BeginEdit(true) opens a fresh editor.
                _updatingSchedule = true;
                var curEditCell = dgvProperties.CurrentCell;
                dgvProperties.EndEdit();
                dgvProperties.CurrentCell = null;
                dgvProperties.CurrentCell = curEditCell;
                dgvProperties.BeginEdit(true);
                _updatingSchedule = false;
            }
        }

        #region "DataGridView dgvProperties"
        private void DgvProperties_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // Landing on a non-editable column starts the timer that moves focus to an
                // editable one.
                if (e.ColumnIndex != VALUE_COL_ORD && e.ColumnIndex != COMP_VAL_COL_ORD)
                {
                    tmrResetFocus.Start();
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvProperties_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // Header-row events, with index -1, are ignored.
                if (e.RowIndex < 0) return;
                int dispTime = 5000;
                int col2_rt = 0;
                // Help tooltip timing: texts longer than 100 characters stay length times 50 ms,
                // for example 240 characters for 12000 ms; others stay 5000 ms. The tip is placed
                // right of the first three columns and (row index minus first displayed row plus
                // 2) row heights down, for example row 5 with row 3 at the top and 22 px rows
                // gives 88 px.
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    if (dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length > 100)
                    {
                        dispTime = dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length * 50;
                    }
                    for (int i = 0; i <= 2; i++)
                    {
                        col2_rt += dgvProperties.Columns[i].Width;
                    }
                    _gridTip.Show(dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText, this.dgvProperties, col2_rt, ((e.RowIndex - dgvProperties.FirstDisplayedScrollingRowIndex) + 2) * dgvProperties.Rows[0].Height, dispTime);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvProperties_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex < 0) return;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    _gridTip.Hide(this);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvProperties_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                // When editing begins on a schedule-typed cell, the 25 px button is laid over the
                // right end of the cell, 2 px higher and 2 px taller than it. For example, a cell
                // at Left 380 and Width 200 gives a button Left of 555.
                if (IsScheduleCell(e.ColumnIndex, e.RowIndex))
                {
                    var rect = dgvProperties.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, true);
                    btnEditSchedule.Width = 25;
                    btnEditSchedule.Left = rect.Left + rect.Width - btnEditSchedule.Width;
                    btnEditSchedule.Top = rect.Top - 2;
                    btnEditSchedule.Height = rect.Height + 2;
                    btnEditSchedule.Visible = true;
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvProperties_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // Dropdown cells widen their list to the widest item plus a scrollbar width, and
                // the list is never made narrower.
                if (e.Control is ComboBox)
                {
                    var cbx = e.Control as ComboBox;
                    if (cbx.Items.Count > 0)
                    {
                        Font F = cbx.Font;
                        Graphics G = cbx.CreateGraphics();
                        float maxItemWidth = 0;
                        foreach (var I in cbx.Items)
                        {
                            var itemWidth = (int)Math.Ceiling(G.MeasureString (I.ToString(), F).Width);
                            if (itemWidth > maxItemWidth) maxItemWidth = itemWidth;
                        }
                        maxItemWidth += SystemInformation.VerticalScrollBarWidth;
                        if (maxItemWidth > cbx.DropDownWidth) cbx.DropDownWidth = (int)maxItemWidth;
                    }
                }
                if (e.Control is TextBox)
                {
                    var tBX = e.Control as TextBox;
                    if (tBX != null)
                    {
                        // Gray cells, which mark read-only values, and schedule cells get a
                        // read-only text box; schedule text is changed only through the wizard
                        // button.
                        if ((dgvProperties.CurrentCell.Style.ForeColor == SystemColors.GrayText) || IsScheduleCell(dgvProperties.CurrentCell.ColumnIndex, dgvProperties.CurrentCell.RowIndex))
                        {
                            tBX.ReadOnly = true;
                        }
                        else
                        {
                            tBX.ReadOnly = false;
                        }
                    }
                }
                // Shift tracking is attached only when every other row already has a value.
                if (!AreAllButCurrentPhysicalPropertyGridValuesPopulated()) return;

                // The grid reuses its editing controls, so removing the handlers before adding
                // them keeps a single subscription per control.
                e.Control.KeyDown -= EditingCell_KeyDown; e.Control.KeyUp -= EditingCell_KeyUp;
                e.Control.KeyDown += EditingCell_KeyDown; e.Control.KeyUp += EditingCell_KeyUp;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvProperties_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // The schedule button is hidden when an edit of a schedule cell ends, except while
                // the wizard is refreshing that cell.
                if (IsScheduleCell(e.ColumnIndex, e.RowIndex) && !_updatingSchedule)
                {
                    btnEditSchedule.Visible = false;
                }
                PhysicalProperty phProp = null;
                // Only Value-column edits on a writable grid and a valid row are written back, and
                // nothing is written while the pointer is over Cancel or Help.
                if (_mouseInCancelButton || e.ColumnIndex != VALUE_COL_ORD || IsGridReadOnly || e.RowIndex < 0 || e.RowIndex >= dgvProperties.Rows.Count) return;
                Cursor = Cursors.WaitCursor;
                phProp = GetPhysicalPropertyForRow(dgvProperties.Rows[e.RowIndex]);
                // A null cell is stored as empty text, and the model is assigned only when the
                // text differs from the stored value.
                if (phProp.Value != (dgvProperties.Rows[e.RowIndex].Cells[VALUE_COL_ORD].Value == null ? string.Empty : dgvProperties.Rows[e.RowIndex].Cells[VALUE_COL_ORD].Value.ToString()))
                {
                    phProp.Value = dgvProperties.Rows[e.RowIndex].Cells[VALUE_COL_ORD].Value == null ? string.Empty : dgvProperties.Rows[e.RowIndex].Cells[VALUE_COL_ORD].Value.ToString();
                }
                if (_supressPropValidationCheck) return;
                // NA is rejected for editable properties. Other invalid values are reported only
                // when they are not empty, so empty values are left for the check in
                // BtnNavigate_Click.
                if (phProp.IsEditable && phProp.Value.ToUpper() == "NA")
                {
                    MessageBox.Show("NA is not a valid value.", "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else if (!phProp.IsPropertyValueValid && !string.IsNullOrEmpty(phProp.Value))
                {
                    MessageBox.Show(this, phProp.PropertyValidationErrors, "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Handling the event, even with an empty body, keeps the DataGridView from showing its
        /// default data-error dialog.
        /// </summary>
        private void DgvProperties_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// While the schedule button is shown, it follows the current cell as the grid scrolls;
        /// only its position changes, not its size.
        /// </summary>
        private void DgvProperties_Scroll(object sender, ScrollEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender));
                if (btnEditSchedule.Visible)
                {
                    var rect = dgvProperties.GetCellDisplayRectangle(dgvProperties.CurrentCell.ColumnIndex, dgvProperties.CurrentCell.RowIndex, true);
                    btnEditSchedule.Left = rect.Left + rect.Width - btnEditSchedule.Width;
                    btnEditSchedule.Top = rect.Top - 2;
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Value and Compare Value text longer than the MaxCharsToDisplayInTextboxes setting is
        /// shown cut to that length plus "...". For example, with a setting of 50 a 70-character
        /// value shows 50 characters and "...". Only the display changes, since the cell keeps its
        /// full value.
        /// </summary>
        private void DgvProperties_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.Value != null)
            {
                if (e.ColumnIndex == VALUE_COL_ORD || e.ColumnIndex == COMP_VAL_COL_ORD)
                {
                    try
                    {
                        string sStr = e.Value.ToString();
                        if (sStr.Length > BEoptCommon.Properties.Settings.Default.MaxCharsToDisplayInTextboxes)
                            e.Value = sStr.Substring(0, BEoptCommon.Properties.Settings.Default.MaxCharsToDisplayInTextboxes) + "...";
                        else
                            e.Value = sStr;
                        e.FormattingApplied = true;
                    }
                    catch (System.FormatException)
                    {
                        e.FormattingApplied = false;
                    }
                }
            }
        }
        #endregion

        // Physical Properties Grid
        private void EditingCell_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Pressing Shift marks the next focus move as a Shift+Tab; releasing it clears the
                // flag in the KeyUp handler.
                if (e.KeyCode == Keys.ShiftKey) _backTab = true;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void EditingCell_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.ShiftKey) _backTab = false;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        #region TmrCalcValues
        private void TmrCalcValues_Tick(object sender, EventArgs e)
        {
            try
            {
                GetPhysicalPropertyForRow(dgvProperties.CurrentRow).Value = dgvProperties.CurrentCell.EditedFormattedValue.ToString();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        #endregion

        #region DataGridView dgvOptEcoProps
        private void DgvOptEcoProps_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // Landing on a non-editable column of the material-cost grid starts its
                // focus-reset timer.
                if (e.ColumnIndex != VALUE_COL_ORD && e.ColumnIndex != COMP_VAL_COL_ORD)
                {
                    tmrOptEcoPropResetFocus.Start();
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Same tooltip timing and placement as DgvProperties_CellMouseEnter, measured on the
        /// material-cost grid.
        /// </summary>
        private void DgvOptEcoProps_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            int displayTime, col2Rt;
            try
            {
                if (e.RowIndex < 0) return;
                displayTime = 5000; col2Rt = 0;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    if (dgvOptEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length > 100)
                    {
                        displayTime = dgvOptEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length * 50;
                    }
                    for (int i = 0; i <= 2; i++)
                    {
                        col2Rt += dgvOptEcoProps.Columns[i].Width;
                    }
                    _gridTip.Show(dgvOptEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText, this.dgvOptEcoProps, col2Rt, ((e.RowIndex - dgvOptEcoProps.FirstDisplayedScrollingRowIndex) + 2) * dgvOptEcoProps.Rows[0].Height, displayTime);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvOptEcoProps_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex < 0) return;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    _gridTip.Hide(this);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvOptEcoProps_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                if (e.Control is TextBox)
                {
                    var tBX = e.Control as TextBox;
                    if (tBX != null)
                    {
                        // Value cells are gray, and so read-only here, when the option is used in
                        // a case with output.
                        tBX.ReadOnly = (dgvOptEcoProps.CurrentCell.Style.ForeColor == SystemColors.GrayText);
                    }
                }
                // Unlike the physical grid, Shift tracking is attached on every edit, whether or
                // not other rows are filled.
                e.Control.KeyDown -= OptEditingCell_KeyDown; e.Control.KeyUp -= OptEditingCell_KeyUp;
                e.Control.KeyDown += OptEditingCell_KeyDown; e.Control.KeyUp += OptEditingCell_KeyUp;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvOptEcoProps_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // The same guards as the physical grid, using IsOptEcoPropGridReadOnly.
                if (_mouseInCancelButton || e.ColumnIndex != VALUE_COL_ORD || IsOptEcoPropGridReadOnly || e.RowIndex < 0 || e.RowIndex >= dgvOptEcoProps.Rows.Count || e.ColumnIndex < 0) return;
                float value;
                EconomicProperty prop = null;
                // The property is found by matching both type name and units to the row's Name and
                // Units cells. A deleted property still matches here and is revived below.
                prop = _option.EconProperties.Where(p => p.Type.Name == dgvOptEcoProps.Rows[e.RowIndex].Cells[NAME_COL_ORD].Value.ToString() && p.Type.Units == dgvOptEcoProps.Rows[e.RowIndex].Cells[UNIT_COL_ORD].Value.ToString()).FirstOrDefault();
                // With no property yet, a parsable number creates a new option-level property with
                // an empty id, whose library and project flags copy the option's, and adds it to
                // EconProperties. A blank cell creates nothing.
                if (prop == null)
                {
                    if (dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && !String.IsNullOrEmpty(dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString()))
                    {
                        if (float.TryParse(dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out value))
                        {
                            EconomicPropertyType type = _option.Category.EconomicPropertyTypes.Where(pt => pt.IsOptionType && pt.Name == dgvOptEcoProps.Rows[e.RowIndex].Cells[NAME_COL_ORD].Value.ToString() &&
                                pt.Units == dgvOptEcoProps.Rows[e.RowIndex].Cells[UNIT_COL_ORD].Value.ToString()).FirstOrDefault();
                            prop = new EconomicProperty(Guid.Empty, type.EconomicPropertyTypeId, value, _option.IsInLibrary, _option.IsInProject, _option.ID, ParentPropertyType.Option);
                            prop.SaveToLibrary = _option.SaveToLibrary;
                            prop.SaveToProject = _option.SaveToProject;
                            _option.EconProperties.Add(prop);
                        }
                        else
                        {
                            // The handler is detached while the cell is cleared so that write
                            // cannot re-enter this method.
                            dgvOptEcoProps.CellEndEdit -= DgvOptEcoProps_CellEndEdit;
                            dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = string.Empty;
                            dgvOptEcoProps.CellEndEdit += DgvOptEcoProps_CellEndEdit;
                            MessageBox.Show("Please enter a valid number.", "Invalid Cost/Lifetime value");
                        }
                    }
                }
                else
                {
                    // A null cell marks the existing property deleted, so
                    // AreEconomicPropertiesValid counts its type as missing. A non-null value
                    // undeletes it, and an unparsable entry puts the stored value back in the
                    // cell.
                    if (dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value == null)
                    {
                        prop.IsDeleted = true;
                    }
                    else
                    {
                        prop.IsDeleted = false;
                        if (float.TryParse(dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out value))
                        {
                            prop.Value = value;
                        }
                        else
                        {
                            dgvOptEcoProps.CellEndEdit -= DgvOptEcoProps_CellEndEdit;
                            dgvOptEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = prop.Value;
                            dgvOptEcoProps.CellEndEdit += DgvOptEcoProps_CellEndEdit;
                            MessageBox.Show("Please enter a valid number.", "Invalid Cost/Lifetime value");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Handling the event keeps the DataGridView from showing its default data-error dialog for
        /// this grid.
        /// </summary>
        private void DgvOptEcoProps_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        // Option Economic Properties Grid
        private void OptEditingCell_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Pressing Shift marks the next focus move in the material-cost grid as backward.
                if (e.KeyCode == Keys.ShiftKey) _optBackTab = true;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void OptEditingCell_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.ShiftKey) _optBackTab = false;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        #endregion

        #region DataGridView dgvMeasureEcoProps
        private void DgvMeasureEcoProps_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // Landing on a non-editable column of the labor grid starts its focus-reset timer.
                if (e.ColumnIndex != VALUE_COL_ORD && e.ColumnIndex != COMP_VAL_COL_ORD)
                {
                    tmrMeasEcoPropResetFocus.Start();
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Same tooltip timing and placement as DgvProperties_CellMouseEnter, measured on the labor
        /// grid.
        /// </summary>
        private void DgvMeasureEcoProps_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            int displayTime, col2Rt;
            try
            {
                if (e.RowIndex < 0) return;
                displayTime = 5000; col2Rt = 0;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    if (dgvMeasureEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length > 100)
                    {
                        displayTime = dgvMeasureEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length * 50;
                    }
                    for (int i = 0; i <= 2; i++)
                    {
                        col2Rt += dgvMeasureEcoProps.Columns[i].Width;
                    }
                    _gridTip.Show(dgvMeasureEcoProps.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText, this.dgvMeasureEcoProps, col2Rt, ((e.RowIndex - dgvMeasureEcoProps.FirstDisplayedScrollingRowIndex) + 2) * dgvMeasureEcoProps.Rows[0].Height, displayTime);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvMeasureEcoProps_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex < 0) return;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    _gridTip.Hide(this);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvMeasureEcoProps_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                if (e.Control is TextBox)
                {
                    var tBX = e.Control as TextBox;
                    if (tBX != null)
                    {
                        // Value cells are gray, and so read-only here, when the selected measure
                        // is used in a case with output.
                        tBX.ReadOnly = (dgvMeasureEcoProps.CurrentCell.Style.ForeColor == SystemColors.GrayText);
                    }
                }
                e.Control.KeyDown -= MeasEditingCell_KeyDown; e.Control.KeyUp -= MeasEditingCell_KeyUp;
                e.Control.KeyDown += MeasEditingCell_KeyDown; e.Control.KeyUp += MeasEditingCell_KeyUp;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvMeasureEcoProps_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e));
                // The same guards as the other grids, using IsMeasEcoPropGridReadOnly.
                if (_mouseInCancelButton || e.ColumnIndex != VALUE_COL_ORD || IsMeasEcoPropGridReadOnly || e.RowIndex < 0 || e.RowIndex >= dgvMeasureEcoProps.Rows.Count || e.ColumnIndex < 0) return;
                float value;
                EconomicProperty prop = null;
                // The property is searched among the economic properties of the associated
                // measures whose text matches the selected measure's text, matching the row's type
                // name and units.
                prop = _option.AssociatedMeasures.Where(m => m.ToString() == cbMeasure.SelectedItem.ToString())
                        .SelectMany(m => m.EconProperties, (m, p) => new { m, p })
                        .Where(b => b.p.Type.Name == dgvMeasureEcoProps.Rows[e.RowIndex].Cells[NAME_COL_ORD].Value.ToString() && b.p.Type.Units == dgvMeasureEcoProps.Rows[e.RowIndex].Cells[UNIT_COL_ORD].Value.ToString())
                        .Select(b => b.p).FirstOrDefault();
                if (prop == null)
                {
                    if (dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && !String.IsNullOrEmpty(dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString()))
                    {
                        if (float.TryParse(dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out value))
                        {
                            // A new property uses a measure-level type, and its parent is the
                            // associated measure with the selected measure's ID, from which it
                            // also copies its library and project flags.
                            EconomicPropertyType type = _option.Category.EconomicPropertyTypes.Where(pt => !pt.IsOptionType && pt.Name == dgvMeasureEcoProps.Rows[e.RowIndex].Cells[NAME_COL_ORD].Value.ToString()
                                && pt.Units == dgvMeasureEcoProps.Rows[e.RowIndex].Cells[UNIT_COL_ORD].Value.ToString()).FirstOrDefault();
                            Measure measure = _option.AssociatedMeasures.Where(m => m.ID == ((Measure)cbMeasure.SelectedItem).ID).FirstOrDefault();
                            prop = new EconomicProperty(Guid.Empty, type.EconomicPropertyTypeId, value, measure.IsInLibrary, measure.IsInProject, measure.ID, ParentPropertyType.Measure);
                            prop.SaveToLibrary = measure.SaveToLibrary;
                            prop.SaveToProject = measure.SaveToProject;
                            measure.EconProperties.Add(prop);
                        }
                        else
                        {
                            // The handler is detached while the cell is cleared so that write
                            // cannot re-enter this method.
                            dgvMeasureEcoProps.CellEndEdit -= DgvMeasureEcoProps_CellEndEdit;
                            dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = string.Empty;
                            dgvMeasureEcoProps.CellEndEdit += DgvMeasureEcoProps_CellEndEdit;
                            MessageBox.Show("Please enter a valid number.", "Invalid Cost/Lifetime value");
                        }
                    }
                }
                else
                {
                    // A null cell marks the property deleted and a number updates it; an
                    // unparsable entry puts the stored value back, as in the material-cost grid.
                    if (dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value == null)
                    {
                        prop.IsDeleted = true;
                    }
                    else
                    {
                        prop.IsDeleted = false;
                        if (float.TryParse(dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out value))
                        {
                            prop.Value = value;
                        }
                        else
                        {
                            dgvMeasureEcoProps.CellEndEdit -= DgvMeasureEcoProps_CellEndEdit;
                            dgvMeasureEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = prop.Value;
                            dgvMeasureEcoProps.CellEndEdit += DgvMeasureEcoProps_CellEndEdit;
                            MessageBox.Show("Please enter a valid number.", "Invalid Cost/Lifetime value");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void DgvMeasureEcoProps_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        // Measure Economic Properties Grid
        private void MeasEditingCell_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Pressing Shift marks the next focus move in the labor grid as backward.
                if (e.KeyCode == Keys.ShiftKey) _measBackTab = true;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        private void MeasEditingCell_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.ShiftKey) _measBackTab = false;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        #endregion

        private void Combo_DropDown(object sender, EventArgs e)
        {
            try
            {
                ((ComboBox)sender).BackColor = SystemColors.Window;
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }

        /// <summary>
        /// Rows are matched to properties by the Name-column text, not by position. A null row, a
        /// negative index or an index past the option's property count gives null.
        /// </summary>
        private PhysicalProperty GetPhysicalPropertyForRow(DataGridViewRow r)
        {
            if (r == null || r.Index < 0 || r.Index > _option.Properties.Count - 1) return null;
            return _option.Properties.Where(p => p.PhysicalPropertyType.Name == r.Cells[NAME_COL_ORD].Value.ToString()).FirstOrDefault();
        }

        /// <summary>
        /// Rebuilds the physical property grid from _option, with compare values from
        /// _compareOption when one is set. Each property first becomes a GridPhysProp with a
        /// display flag; shown ones become rows in type DisplayOrder, and hidden ones get their
        /// type's fixed value. Blank Value cells are then refilled from SavedPropValues for the
        /// current type.
        /// </summary>
        private void PopulatePhysPropGrids(bool HideControlsWhilePopulating = false)
        {
            int dgvRow = 0;
            IList<GridPhysProp> modGridList = new List<GridPhysProp>();
            if (HideControlsWhilePopulating)
            {
                dgvProperties.Visible = false;
                lblProperties.Visible = false;
            }
            dgvProperties.Rows.Clear();
            if (_compareOption == null)
            {
                foreach (var prop in _option.Properties)
                {
                    // A property is shown when it is editable or its fixed value for the option
                    // type is not NA, and its type belongs to the option's current type.
                    if ((prop.IsEditable || prop.Option.OptionType.PhysicalPropertyTypeNonEditableValues[prop.PhysicalPropertyTypeId].ToUpper() != "NA") && _option.OptionType.PhysicalPropertyTypes.Contains(prop.PhysicalPropertyType))
                    {
                        modGridList.Add(new GridPhysProp(prop, prop.Option, prop.PhysicalPropertyType, string.Empty, true));
                    }
                    else
                    {
                        modGridList.Add(new GridPhysProp(prop, prop.Option, prop.PhysicalPropertyType, string.Empty, false));
                    }
                }
            }
            else
            {
                foreach (var prop in _option.Properties)
                {
                    foreach (var compProp in _compareOption.Properties)
                    {
                        if (compProp.PhysicalPropertyTypeId == prop.PhysicalPropertyTypeId)
                        {
                            // With a comparison option, a row is shown when either side qualifies.
                            // Properties without a same-type counterpart in the comparison option
                            // are left out of the grid.
                            if ((prop.IsEditable || prop.Option.OptionType.PhysicalPropertyTypeNonEditableValues[prop.PhysicalPropertyTypeId].ToUpper() != "NA") && _option.OptionType.PhysicalPropertyTypes.Contains(prop.PhysicalPropertyType) || (compProp.IsEditable || compProp.Option.OptionType.PhysicalPropertyTypeNonEditableValues[compProp.PhysicalPropertyTypeId].ToUpper() != "NA") && _option.OptionType.PhysicalPropertyTypes.Contains(compProp.PhysicalPropertyType))
                            {
                                modGridList.Add(new GridPhysProp(prop, prop.Option, prop.PhysicalPropertyType, compProp.Value, true));
                            }
                            else
                            {
                                modGridList.Add(new GridPhysProp(prop, prop.Option, prop.PhysicalPropertyType, compProp.Value, false));
                            }
                            break;
                        }
                    }
                }
            }
            // The Compare Value column is visible only while a comparison option is set.
            dgvProperties.Columns[COMP_VAL_COL_ORD].Visible = (_compareOption != null);
            dgvRow = 0;
            // dgvRow counts only the rows actually added, so it stays in step with the grid's row
            // indexes while hidden properties are skipped.
            foreach (var prop in modGridList.OrderBy(prop => prop.Type.DisplayOrder))
            {
                if (prop.Display)
                {
                    dgvProperties.Rows.Add();
                    dgvProperties.Rows[dgvRow].Cells[NAME_COL_ORD].Value = prop.Type.Name;  // Name
                    dgvProperties.Rows[dgvRow].Cells[NAME_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                    dgvProperties.Rows[dgvRow].Cells[NAME_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                    dgvProperties.Rows[dgvRow].Cells[UNIT_COL_ORD].Value = prop.Type.Units;  // Units
                    dgvProperties.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                    dgvProperties.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                    // Dropdown cells are used only for editable properties of user-defined options
                    // without output whose type lists possible values. A value not in the list is
                    // replaced by the first item, in both the cell and the model.
                    if (prop.Type.PossibleDropdownValues.Count > 0 && _option.IsUserDefined && !_option.UsedInCaseWithOutput && prop.IsEditable)
                    {
                        DataGridViewComboBoxCell cCell = new DataGridViewComboBoxCell();  // Value
                        cCell.DataSource = prop.Type.PossibleDropdownValues;
                        cCell.Value = prop.Value;
                        if (!prop.Type.PossibleDropdownValues.Contains(prop.Value))
                        {
                            cCell.Value = prop.Type.PossibleDropdownValues[0];
                            prop.Value = prop.Type.PossibleDropdownValues[0];
                        }
                        dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD] = cCell;
                    }
                    else
                    {
                        // A non-editable property is forced to its type's fixed value. NA is shown
                        // as a blank cell when the type marks the property editable, so the user
                        // is prompted to enter a value.
                        if (!prop.IsEditable && prop.Value != _option.OptionType.PhysicalPropertyTypeNonEditableValues[prop.Type.PropertyTypeId])
                        {
                            prop.Value = _option.OptionType.PhysicalPropertyTypeNonEditableValues[prop.Type.PropertyTypeId];
                        }
                        dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].Value = prop.Value.ToUpper() == "NA" && _option.OptionType.PhysicalPropertyTypeIsEditable[prop.Type.PropertyTypeId] ? string.Empty : prop.Value;
                    }
                    // WindowText marks editable Value cells and GrayText read-only ones. The color
                    // is read back by the EditingControlShowing handler and IsScheduleCell, so it
                    // acts as state, not only styling.
                    dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.ForeColor = (_option.IsUserDefined && !_option.UsedInCaseWithOutput && prop.IsEditable ? SystemColors.WindowText : SystemColors.GrayText);
                    dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionForeColor = (_option.IsUserDefined && !_option.UsedInCaseWithOutput && prop.IsEditable ? SystemColors.WindowText : SystemColors.GrayText);
                    dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.BackColor = SystemColors.Window;
                    dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionBackColor = SystemColors.Window;

                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Value = prop.CompareValue;  // Comparison Value
                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.ForeColor = SystemColors.GrayText;
                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionForeColor = SystemColors.GrayText;
                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.BackColor = Color.Moccasin;
                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionBackColor = Color.Moccasin;
                    dgvProperties.Rows[dgvRow].Cells[NAME_COL_ORD].ToolTipText = string.Empty;
                    dgvProperties.Rows[dgvRow].Cells[UNIT_COL_ORD].ToolTipText = string.Empty;
                    // The help tooltip comes from the type definition, with literal "\n" sequences
                    // turned into line breaks.
                    dgvProperties.Rows[dgvRow].Cells[HELP_COL_ORD].ToolTipText = SetToolTipTextWidth(prop.Type.Definition.Replace("\\n", Environment.NewLine), 100);
                    dgvProperties.Rows[dgvRow].Cells[VALUE_COL_ORD].ToolTipText = string.Empty;
                    dgvProperties.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].ToolTipText = string.Empty;
                    dgvRow++;
                }
                else
                {
                    // Hidden properties always receive their type's fixed value so the model stays
                    // complete without a row.
                    prop.Value = _option.OptionType.PhysicalPropertyTypeNonEditableValues[prop.Type.PropertyTypeId];
                }
            }
            // Blank Value cells are refilled from SavedPropValues for the current type, writing
            // both the cell and the model.
            foreach (DataGridViewRow r in dgvProperties.Rows)
            {
                if (r.Cells[VALUE_COL_ORD].Value == null || string.IsNullOrEmpty(r.Cells[VALUE_COL_ORD].Value.ToString()))
                {
                    foreach (var prop in _option.Properties)
                    {
                        if (prop.PhysicalPropertyType.Name == r.Cells[NAME_COL_ORD].Value.ToString())
                        {
                            foreach (var Svd in SavedPropValues)
                            {
                                if (Svd.OptTypeID == _option.OptionType.OptionTypeId && Svd.PropTypeID == prop.PhysicalPropertyTypeId)
                                {
                                    r.Cells[VALUE_COL_ORD].Value = Svd.Value;
                                    prop.Value = Svd.Value;
                                    break;
                                }
                            }
                            break;
                        }
                    }
                }
            }
            // The grid and its label are shown only when at least one row exists, which also
            // undoes the hiding done at the start.
            dgvProperties.Visible = (dgvProperties.Rows.Count > 0);
            lblProperties.Visible = dgvProperties.Visible;
        }  // Physical Properties

        /// <summary>
        /// Rebuilds the material-cost grid with one row per option-level economic property type of
        /// the category, even when the option has no property of that type, in which case Value
        /// stays blank. Rows are ordered by LinkingGroupID, then Type, then id.
        /// </summary>
        private void RePopulateOptionEcoPropGrid(bool HideControlsWhilePopulating = false)
        {
            int dgvRow = 0;
            IList<GridOptEcoProp> modGridList = new List<GridOptEcoProp>();
            // EditingControlShowing is detached during the rebuild and attached again at the end.
            dgvOptEcoProps.EditingControlShowing -= DgvOptEcoProps_EditingControlShowing;
            if (HideControlsWhilePopulating)
            {
                dgvOptEcoProps.Visible = false;
                lblOptEcoProps.Visible = false;
            }
            dgvOptEcoProps.Rows.Clear();
            foreach (var ecoProp in _option.EconProperties)
            {
                modGridList.Add(new GridOptEcoProp(ecoProp, ecoProp.Option, ecoProp.Type));
            }
            dgvOptEcoProps.Columns[COMP_VAL_COL_ORD].Visible = (_compareOption != null);
            foreach (var propType in _option.Category.EconomicPropertyTypes
                .Where(pt => pt.IsOptionType)
                .OrderBy(pt => pt.LinkingGroupID)
                .ThenBy(pt => pt.Type)
                .ThenBy(pt => pt.EconomicPropertyTypeId)
                .ToList())
            {
                dgvOptEcoProps.Rows.Add();
                dgvOptEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Value = propType.Name;  // Name
                dgvOptEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                dgvOptEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                dgvOptEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Value = propType.Units;  // Units
                dgvOptEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                dgvOptEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                // Each row shows the first non-deleted property of its type; deleted ones are
                // ignored.
                var gridProp = modGridList.Where(prp => !prp.BaseProp.IsDeleted && prp.Type.EconomicPropertyTypeId == propType.EconomicPropertyTypeId).FirstOrDefault();
                if (gridProp != null && gridProp.Value.HasValue)
                {
                    dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Value = gridProp.Value;
                }
                // Value cells are gray only for options used in a case with output.
                dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.ForeColor = (!_option.UsedInCaseWithOutput ? SystemColors.WindowText : SystemColors.GrayText);
                dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionForeColor = (!_option.UsedInCaseWithOutput ? SystemColors.WindowText : SystemColors.GrayText);
                dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.BackColor = SystemColors.Window;
                dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionBackColor = SystemColors.Window;

                float? compareValue = null;
                if (_compareOption != null)
                {
                    compareValue = _compareOption.EconProperties
                        .Where(prp => !prp.IsDeleted && prp.Type.EconomicPropertyTypeId == propType.EconomicPropertyTypeId)
                        .Select(prp => prp.Value)
                        .FirstOrDefault();
                }
                if (compareValue.HasValue)
                {
                    dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Value = compareValue;  // Comparison Value
                }
                dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.ForeColor = SystemColors.GrayText;
                dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionForeColor = SystemColors.GrayText;
                dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.BackColor = Color.Moccasin;
                dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionBackColor = Color.Moccasin;
                dgvOptEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].ToolTipText = string.Empty;
                dgvOptEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].ToolTipText = string.Empty;
                // When the definition is blank, the help tooltip falls back to the type name.
                if (string.IsNullOrEmpty(propType.Definition.Trim()))
                {
                    dgvOptEcoProps.Rows[dgvRow].Cells[HELP_COL_ORD].ToolTipText = SetToolTipTextWidth(propType.Name, 100);
                }
                else
                {
                    dgvOptEcoProps.Rows[dgvRow].Cells[HELP_COL_ORD].ToolTipText = SetToolTipTextWidth(propType.Definition.Replace("\\n", Environment.NewLine), 100);
                }
                dgvOptEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].ToolTipText = string.Empty;
                dgvOptEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].ToolTipText = string.Empty;
                dgvRow++;
            }
            dgvOptEcoProps.EditingControlShowing += DgvOptEcoProps_EditingControlShowing;
        }  // Option Economic Properties

        /// <summary>
        /// Rebuilds the labor grid for one measure, with one row per measure-level type of the
        /// measure's category, ordered by LinkingGroupID then id. Compare values come from the
        /// matching measure of the comparison option.
        /// </summary>
        private void RePopulateMeasureEcoPropGrid(Measure measure)
        {
            Measure compareMeasure = null;
            int dgvRow = 0;
            IList<GridMeasEcoProp> modGridList = new List<GridMeasEcoProp>();
            dgvMeasureEcoProps.EditingControlShowing -= DgvMeasureEcoProps_EditingControlShowing;
            dgvMeasureEcoProps.Rows.Clear();
            // A null measure leaves the grid empty, as happens before the measure list is built.
            if (measure == null) return;
            compareMeasure = GetCompareMeasure(measure);
            // Without a comparison measure every property of the measure is listed. With one, only
            // properties that have a same-type counterpart in it are listed, and their Value cells
            // are filled.
            if (compareMeasure == null)
            {
                foreach (var ecoProp in measure.EconProperties)
                {
                    modGridList.Add(new GridMeasEcoProp(ecoProp, ecoProp.Measure, ecoProp.Type, null));
                }
            }
            else
            {
                foreach (var ecoProp in measure.EconProperties)
                {
                    foreach (var compProp in compareMeasure.EconProperties)
                    {
                        if (compProp.EconomicPropertyTypeId == ecoProp.EconomicPropertyTypeId)
                        {
                            modGridList.Add(new GridMeasEcoProp(ecoProp, ecoProp.Measure, ecoProp.Type, compProp.Value));
                            break;
                        }
                    }
                }
            }
            // The Compare Value column follows _compareOption, so it shows empty when no
            // comparison measure matched.
            dgvMeasureEcoProps.Columns[COMP_VAL_COL_ORD].Visible = (_compareOption != null);
            foreach (var propType in measure.Category.EconomicPropertyTypes
                .Where(pt => !pt.IsOptionType)
                .OrderBy(pt => pt.LinkingGroupID)
                .ThenBy(pt => pt.EconomicPropertyTypeId)
                .ToList())
            {
                dgvMeasureEcoProps.Rows.Add();
                dgvMeasureEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Value = propType.Name;  // Name
                dgvMeasureEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                dgvMeasureEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                dgvMeasureEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Value = propType.Units;  // Units
                dgvMeasureEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                dgvMeasureEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;
                // Value and Compare Value styling is set only on rows that have a non-deleted
                // property; other rows keep the column defaults.
                foreach (var gridProp in modGridList.Where(prp => !prp.BaseProp.IsDeleted).ToList())
                {
                    if (gridProp.Type.EconomicPropertyTypeId == propType.EconomicPropertyTypeId)
                    {
                        if (gridProp.Value.HasValue)
                        {
                            dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Value = gridProp.Value;
                        }
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.ForeColor = (!measure.UsedInCaseWithOutput ? SystemColors.WindowText : SystemColors.GrayText);
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionForeColor = (!measure.UsedInCaseWithOutput ? SystemColors.WindowText : SystemColors.GrayText);
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.BackColor = SystemColors.Window;
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].Style.SelectionBackColor = SystemColors.Window;
                        if (gridProp.CompareValue.HasValue)
                        {
                            dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Value = gridProp.CompareValue;  // Comparison Value
                        }
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.ForeColor = SystemColors.GrayText;
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionForeColor = SystemColors.GrayText;
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.BackColor = Color.Moccasin;
                        dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].Style.SelectionBackColor = Color.Moccasin;
                    }
                }
                dgvMeasureEcoProps.Rows[dgvRow].Cells[NAME_COL_ORD].ToolTipText = string.Empty;
                dgvMeasureEcoProps.Rows[dgvRow].Cells[UNIT_COL_ORD].ToolTipText = string.Empty;
                // When the definition is blank, the help tooltip falls back to the type name.
                if (string.IsNullOrEmpty(propType.Definition.Trim()))
                {
                    dgvMeasureEcoProps.Rows[dgvRow].Cells[HELP_COL_ORD].ToolTipText = SetToolTipTextWidth(propType.Name, 100);
                }
                else
                {
                    dgvMeasureEcoProps.Rows[dgvRow].Cells[HELP_COL_ORD].ToolTipText = SetToolTipTextWidth(propType.Definition.Replace("\\n", Environment.NewLine), 100);
                }
                dgvMeasureEcoProps.Rows[dgvRow].Cells[VALUE_COL_ORD].ToolTipText = string.Empty;
                dgvMeasureEcoProps.Rows[dgvRow].Cells[COMP_VAL_COL_ORD].ToolTipText = string.Empty;
                dgvRow++;
            }
            dgvMeasureEcoProps.EditingControlShowing += DgvMeasureEcoProps_EditingControlShowing;
        }  // Measure Economic Properties

        /// <summary>
        /// 60 px are left for the option-type row above the grid and the checkboxes below it; for
        /// example, a panel of 395 px gives a 335 px grid.
        /// </summary>
        private void SetPhysicalPropertiesGridsHeight()
        {
            dgvProperties.Height = pnlProperties.Height - 60;
        } // Physical Properties

        // Comparison Option

        #region ChangeComparisonOption

        private Measure GetCompareMeasure(Measure CurrentMeasure)
        {
            // Finds in the comparison option's category a measure with the same action type, where
            // the comparison option takes this option's place on the same side and the other side
            // is the same. For example, a measure from this option to X matches one from the
            // comparison option to X. The result is null when no comparison is set or nothing
            // matches.
            Measure CMeasure = null;
            if (_compareOption != null)
            {
                foreach (var measure in _compareOption.Category.Measures)
                {
                    if (measure.ActionTypeId == CurrentMeasure.ActionTypeId)
                    {
                        if (((measure.BeforeOptionId == _compareOption.ID && CurrentMeasure.BeforeOptionId == _option.ID) && measure.AfterOptionId == CurrentMeasure.AfterOptionId)
                            || ((measure.AfterOptionId == _compareOption.ID && CurrentMeasure.AfterOptionId == _option.ID) && measure.BeforeOptionId == CurrentMeasure.BeforeOptionId))
                        {
                            CMeasure = measure;
                            break;
                        }
                    }
                }
            }
            return CMeasure;
        }
        #endregion

        /// <summary>
        /// The labor grid matches the material grid's width, minus a scrollbar width while the
        /// material grid's vertical scrollbar is visible.
        /// </summary>
        private void SetMeasureEcoPropGridWidth()
        {
            dgvMeasureEcoProps.Width = dgvOptEcoProps.Width;
            if (dgvOptEcoProps.Controls.OfType<VScrollBar>().First().Visible)
            {
                dgvMeasureEcoProps.Width -= SystemInformation.VerticalScrollBarWidth;
            }
        }

        /// <summary>
        /// The material grid needs its header plus one row height per option-level type. Both grids
        /// share the panel height minus 72 px; if they overflow it and both exceed half, each gets
        /// half, otherwise the one under half keeps its height. For example, a 395 px panel leaves
        /// 323 and a half of 161, so 200 and 300 become 161 each, while 100 and 300 become 100 and
        /// 223.
        /// </summary>
        private void SetEconomicPropertiesGridsHeight()
        {
            int optGridHeight, measGridHeight;
            int ecoPropTypeNum = _option.Category.EconomicPropertyTypes.Where(pt => pt.IsOptionType).Count();
            optGridHeight = dgvOptEcoProps.ColumnHeadersHeight + (ecoPropTypeNum * dgvOptEcoProps.RowTemplate.Height);
            if (cbMeasure.Items.Count > 0)
            {
                if (cbMeasure.SelectedIndex == -1)
                {
                    // Selecting index 0 here raises CbMeasure_SelectedIndexChanged, which rebuilds
                    // the labor grid.
                    cbMeasure.SelectedIndex = 0;
                }
                measGridHeight = dgvMeasureEcoProps.ColumnHeadersHeight + (_option.AssociatedMeasures.Where(m => m.ID == ((Measure)cbMeasure.SelectedItem).ID).Select(m => m.EconProperties).Count() *
                                                                            dgvMeasureEcoProps.RowTemplate.Height);
            }
            else
            {
                measGridHeight = dgvMeasureEcoProps.ColumnHeadersHeight;
            }
            if ((optGridHeight + measGridHeight) > (pnlEcoProps.Height - 72))
            {
                if (optGridHeight > ((pnlEcoProps.Height - 72) / 2) && measGridHeight > ((pnlEcoProps.Height - 72) / 2))
                {
                    optGridHeight = (pnlEcoProps.Height - 72) / 2;
                    measGridHeight = (pnlEcoProps.Height - 72) / 2;
                }
                else if (optGridHeight <= ((pnlEcoProps.Height - 72) / 2))
                {
                    measGridHeight = pnlEcoProps.Height - 72 - optGridHeight;
                }
                else
                {
                    optGridHeight = pnlEcoProps.Height - 72 - measGridHeight;
                }
            }
            // The labor combo sits 12 px below the material grid, its label 3 px below the combo's
            // top, and the labor grid 12 px below the combo.
            dgvOptEcoProps.Height = optGridHeight + 1;
            cbMeasure.Top = dgvOptEcoProps.Bottom + 12;
            lblMeasure.Top = cbMeasure.Top + 3;
            dgvMeasureEcoProps.Top = cbMeasure.Bottom + 12;
        }

        /// <summary>
        /// The option's properties are checked against option-level types, and each measure that is
        /// not deleted and has an action is checked against measure-level types. The first failure
        /// shows a message and returns false.
        /// </summary>
        private bool IsOptionValid()
        {
            if (!AreEconomicPropertiesValid(_option.EconProperties.Cast <EconomicProperty>().ToList(), false))
            {
                MessageBox.Show("The material costs and lifetimes for the option are incomplete.  Each property in the material costs grid must have a value.", "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            foreach (var m in _option.AssociatedMeasures)
            {
                if (!m.IsDeleted && m.ActionId != 0 && !AreEconomicPropertiesValid(m.EconProperties, true))
                {
                    MessageBox.Show("The labor costs for '" + m.ToString() + "' are incomplete.  Each property in the labor costs grid must have a value for each labor type.", "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }
            return true;
        }

        #region Private Methods

        /// <summary>
        /// IsMeasure selects which half of the category's types is required, option-level types
        /// when false. The list is valid when every required type appears among the non-deleted
        /// properties; for example, required A, B and C with properties of A and C leaves B after
        /// Except, giving false. Extra types do not matter.
        /// </summary>
        private bool AreEconomicPropertiesValid(IList<EconomicProperty> EcoProps, bool IsMeasure)
        {
            IList<EconomicPropertyType> gridAllowedPropTypes = null;
            List<EconomicPropertyType> ecoPropTypes = _option.Category.EconomicPropertyTypes.Where(pt => pt.IsOptionType != IsMeasure).Distinct().ToList();
            gridAllowedPropTypes = EcoProps.Where(p => !p.IsDeleted).Select(p => p.Type).ToList();
            if (ecoPropTypes.Except(gridAllowedPropTypes).Count() > 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The current row is skipped; the first other row with a null or empty Value returns
        /// false, and an empty grid returns true.
        /// </summary>
        private bool AreAllButCurrentPhysicalPropertyGridValuesPopulated()
        {
            foreach (DataGridViewRow row in dgvProperties.Rows)
            {
                if (!ReferenceEquals(row, dgvProperties.CurrentRow))
                {
                    if (row.Cells[VALUE_COL_ORD].Value == null || String.IsNullOrEmpty(row.Cells[VALUE_COL_ORD].Value.ToString()))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// True only for Value or Compare Value cells on a real row whose property type is a
        /// schedule type. Rows beyond the property list are not expected here, because the type
        /// lookup would have no property to read.
        /// </summary>
        private bool IsScheduleCell(int ColumnIndex, int RowIndex)
        {
            if (ColumnIndex == VALUE_COL_ORD || ColumnIndex == COMP_VAL_COL_ORD)
            {
                if (RowIndex > -1 && RowIndex != dgvProperties.NewRowIndex)
                {
                    DataGridViewCell cll = dgvProperties.Rows[RowIndex].Cells[ColumnIndex];
                    // The only cells excluded here are gray cells holding NA; gray cells with
                    // other text and editable cells go on to the type check.
                    if (!(cll.Style.ForeColor == SystemColors.GrayText) || !(cll.Value.ToString().ToUpper() == "NA"))
                    {
                        if (GetPhysicalPropertyForRow(dgvProperties.Rows[RowIndex]).PhysicalPropertyType.IsScheduleDatatype)
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        #endregion
    }
}
