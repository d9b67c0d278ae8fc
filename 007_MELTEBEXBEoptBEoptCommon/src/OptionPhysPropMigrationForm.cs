/*
 * Walks the user through a list of migrated options one at a time, letting them pick each option's
 * type and fill in the physical property values the migration could not supply. The constructor
 * reads every option's properties from the project database behind cmd and their allowed values
 * from the library database. Load then shows the first option through ChangeOption, which reloads
 * the category's option types, binds the type selector and triggers RefreshGrid to rebuild the
 * grid from the option's Props and the selected type's editability rules. The navigate button
 * validates every row with IsCompleteAndValid, writes them with SaveOption, and then advances or
 * closes; FormClosing counts the options still incomplete in the database to set DialogResult. The
 * one SQLiteCommand cmd is shared by every query, so each use resets its CommandText and
 * Parameters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SQLite;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public partial class OptionPhysPropMigrationForm : Form
    {
        /// <summary>
        /// Column indexes into each grid row. They follow the order in which the designer adds
        /// OptionName, Units, Help and Value to dgvProperties, so reordering those columns requires
        /// changing these values too.
        /// </summary>
        private const int NAME_COL_ORD = 0;
        private const int UNIT_COL_ORD = 1;
        private const int HELP_COL_ORD = 2;
        private const int VALUE_COL_ORD = 3;

        #region Class Variables

        /// <summary>
        /// Tooltip for the grid
        /// </summary>
        private readonly ToolTip _gridTip = new ToolTip();

        /// <summary>
        /// The option being displayed in the grid
        /// </summary>
        private MigrationOption _option;

        /// <summary>
        /// The list of all options being migrated
        /// </summary>
        private IList<MigrationOption> OptionList;

        /// <summary>
        /// Pointer to the current option being displayed in the grid
        /// </summary>
        private int _currentOptOrdinal = -1;

        /// <summary>
        /// Reusable sqlite command
        /// </summary>
        private SQLiteCommand cmd;

        /// <summary>
        /// All option types for the selected option category
        /// </summary>
        private IList<MigrationOptionType> OptionTypeList = new List<MigrationOptionType>();

        /// <summary>
        /// SQLiteCommand for the library database
        /// </summary>
        private SQLiteCommand LibCmd = DBManagement.LocalLibraryDBCommand;

        /// <summary>
        /// Whether to validate the option types on closing this form
        /// </summary>
        private bool ValidateOptionTypesOnExit = true;

        /// <summary>
        /// Whether to validate the property values on closing this form
        /// </summary>
        private bool ValidatePropertyValuesOnExit = true;

        /// <summary>
        /// A list of all saved property values, used so that switching option types won't lose the values entered previously
        /// </summary>
        private IList<MigrationSavedPropValue> SavedPropValues = new List<MigrationSavedPropValue>();

        /// <summary>
        /// Whether backtab was pressed
        /// </summary>
        private bool _backTab = false;

        #endregion

        #region Constructor/Destructor

        /// <summary>
        /// Loads everything the wizard needs up front: each option's Props from cmd, the allowed
        /// values for text-typed properties from the library command, and one empty SavedPropValues
        /// entry per option/property pair. Any exception is shown and swallowed, so the form can
        /// still open with only part of this data loaded.
        /// </summary>
        public OptionPhysPropMigrationForm(SQLiteCommand Cmd, IList<MigrationOption> optionList, bool validateOptionTypesOnExit = true, bool validatePropertyValuesOnExit = true)
        {
            InitializeComponent();

            try
            {
                // cmd is kept for the form's lifetime and is reused later by ChangeOption,
                // SaveOption, RefreshOptionTypeList and FormClosing.
                this.cmd = Cmd;
                this.OptionList = optionList;

                this.ValidateOptionTypesOnExit = validateOptionTypesOnExit;
                this.ValidatePropertyValuesOnExit = validatePropertyValuesOnExit;
                
                // Get all physical properties for options
                this.cmd.CommandText = "SELECT P.PhysicalPropertyGUID, PT.PropertyTypeName, PT.Units, PT.DisplayOrder, P.PhysicalPropertyValue, P.PhysicalPropertyTypeID, PT.Definition, PT.xmlName " +
                                      "FROM PhysicalProperty P JOIN PhysicalPropertyType PT ON P.PhysicalPropertyTypeID = PT.PhysicalPropertyTypeID " +
                                      "WHERE P.OptionGUID = @ID ORDER BY PT.DisplayOrder;";
                // The single @ID parameter is created once and only its Value changes per option,
                // so each ExecuteReader returns just that option's rows, in DisplayOrder.
                this.cmd.Parameters.Clear();
                this.cmd.Parameters.Add(new SQLiteParameter("@ID"));
                foreach (MigrationOption option in OptionList)
                {
                    this.cmd.Parameters[0].Value = option.ID;
                    using (SQLiteDataReader dr = this.cmd.ExecuteReader())
                    {
                        if (dr.HasRows)
                        {
                            while (dr.Read())
                            {
                                // Columns are read by position, so the SELECT list above must stay
                                // in the same order as the MigrationProperty constructor
                                // arguments.
                                option.Props.Add(new MigrationProperty(dr.GetGuid(0), dr.GetString(1), dr.GetString(2), dr.GetInt32(3), dr.GetString(4), dr.GetInt32(5), dr.GetString(6), dr.GetString(7)));
                            }
                        }
                    }
                }

                // Get all possible values for each property
                this.LibCmd.CommandText = "SELECT PV.PossibleValue FROM PhysicalPropertyTypePossibleValue PV JOIN PhysicalPropertyType PT ON PV.PhysicalPropertyTypeID = PT.PhysicalPropertyTypeID " +
                                            "WHERE PV.PhysicalPropertyTypeID = @ID AND PT.DataType IN ('VARCHAR', 'VARCHAR(5)');";
                // Same single-parameter pattern against the library database. Only property types
                // whose DataType is VARCHAR or VARCHAR(5) return rows here, and RefreshGrid offers
                // a drop-down only when PossibleValues is non-empty.
                this.LibCmd.Parameters.Clear();
                this.LibCmd.Parameters.Add(new SQLiteParameter("@ID"));
                foreach (MigrationOption option in OptionList)
                {
                    foreach (MigrationProperty prop in option.Props)
                    {
                        this.LibCmd.Parameters[0].Value = prop.TypeID;
                        using (SQLiteDataReader dr = this.LibCmd.ExecuteReader())
                        {
                            if (dr.HasRows)
                            {
                                while (dr.Read())
                                {
                                    prop.PossibleValues.Add(dr.GetString(0));
                                }
                            }
                        }
                    }
                }

                // Add saved prop value list
                foreach (MigrationOption option in OptionList)
                {
                    foreach (MigrationProperty prop in option.Props)
                    {
                        // One placeholder per option/property pair, keyed by the option's TypeID
                        // at construction time. cbOptionType_SelectedIndexChanged and RefreshGrid
                        // read or write an entry only when its OptTypeID equals the option's
                        // current TypeID.
                        SavedPropValues.Add(new MigrationSavedPropValue(option.ID, option.TypeID, prop.TypeID, String.Empty));
                    }
                }

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #endregion
        
        #region Event Handlers

        private void OptionPhysPropMigrationForm_Load(object sender, EventArgs e)
        {
            try
            {
                // With a single option there is no next one, so the button closes the form from
                // the start.
                if (this.OptionList.Count() == 1)
                {
                    this.btnNavigate.Text = "Close";
                }

                // Load is where _currentOptOrdinal leaves its initial -1. ChangeOption and the
                // type-change handler both index OptionList with it.
                this._currentOptOrdinal = 0;
                ChangeOption(_currentOptOrdinal);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Sets DialogResult from the database rather than from the grid. The result is OK only
        /// when no user-defined option lacks the prefix that SaveOption adds and no user-defined
        /// option has a blank physical property value. The close itself is not cancelled in either
        /// case.
        /// </summary>
        private void OptionPhysPropMigrationForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                string typeErrCount = "0";
                string valueErrCount = "0";

                // if some options has invalid option types
                if (this.ValidateOptionTypesOnExit)
                {
                    this.cmd.Parameters.Clear();
                    // Counts user-defined options whose name does not start with the
                    // five-character prefix that SaveOption writes when ValidateOptionTypesOnExit
                    // is set.
                    this.cmd.CommandText = "SELECT COUNT(*) FROM Option WHERE IsUserDefined = 1 AND SUBSTR(OptionName, 1, 5) <> '|~^~|';";
                    typeErrCount = this.cmd.ExecuteScalar().ToString();
                }

                // if some option has invalid physical prop value
                if (this.ValidatePropertyValuesOnExit && typeErrCount == "0")
                {
                    // When the type query ran, it already cleared Parameters. This clears them
                    // when that query was skipped, so the command starts with no parameters either
                    // way.
                    if (!this.ValidateOptionTypesOnExit)
                    {
                        this.cmd.Parameters.Clear();
                    }

                    // The LEFT JOIN with PhysicalPropertyGUID IS NOT NULL keeps only options that
                    // have property rows. IFNULL plus TRIM treats NULL, empty and whitespace-only
                    // values alike as missing.
                    this.cmd.CommandText = "SELECT COUNT(*) FROM Option O LEFT JOIN PhysicalProperty P ON O.OptionGUID = P.OptionGUID WHERE O.IsUserDefined = 1 AND P.PhysicalPropertyGUID IS NOT NULL AND TRIM(IFNULL(P.PhysicalPropertyValue, '')) = '';";
                    valueErrCount = this.cmd.ExecuteScalar().ToString();
                }

                // The counts are compared as the strings ExecuteScalar returns. Example: "0" and
                // "2" gives Cancel, while "0" and "0" gives OK.
                this.DialogResult = (typeErrCount == "0" && valueErrCount == "0") ? DialogResult.OK : DialogResult.Cancel;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #region Buttons

        /// <summary>
        /// Runs when the user picks another type for the option on screen. It first copies each
        /// grid row's value into the SavedPropValues entry that matches the option ID, the option's
        /// TypeID before the change, and the row's property. It then switches _option to the new
        /// type and rebuilds the grid.
        /// </summary>
        private void cbOptionType_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                foreach (DataGridViewRow r in this.dgvProperties.Rows)
                {
                    foreach (MigrationProperty prop in OptionList[_currentOptOrdinal].Props)
                    {
                        // Rows are matched to properties by their Name cell, so property names
                        // must be unique within an option.
                        if (prop.Name != r.Cells[NAME_COL_ORD].Value.ToString()) { continue; }

                        foreach (MigrationSavedPropValue val in SavedPropValues)
                        {
                            if (val.OptID == OptionList[_currentOptOrdinal].ID && val.OptTypeID == OptionList[_currentOptOrdinal].TypeID && val.PropTypeID == prop.TypeID)
                            {
                                // A null cell is stored as an empty string.
                                val.Value = (r.Cells[VALUE_COL_ORD].Value == null) ? String.Empty : r.Cells[VALUE_COL_ORD].Value.ToString();
                                break;
                            }
                        }

                        break;
                    }
                }

                // This must come after the saving loop, because that loop keys on the old TypeID.
                // After ChangeOption, OptionList[_currentOptOrdinal] and _option are the same
                // object, so this changes the key the loop used.
                this._option.TypeID = ((MigrationOptionType)cbOptionType.SelectedItem).ID;
                this._option.TypeName = ((MigrationOptionType)cbOptionType.SelectedItem).Name;
                RefreshGrid();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                string strHelpFile = Path.Combine(ApplicationInfo.StartupPath, Settings.Default.HelpFile);
                // Opens the help file stored next to the application, at a fixed topic ID.
                System.Windows.Forms.Help.ShowHelp(this, strHelpFile, HelpNavigator.TopicId, "1220");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void btnNavigate_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                // Validates every row of the current option before anything is written. On
                // failure, IsCompleteAndValid has already shown a message and the user stays on
                // this option.
                if (!IsCompleteAndValid()) { return; }

                Cursor.Current = Cursors.WaitCursor;

                SaveOption();

                // Example with three options: the clicks at ordinals 0 and 1 save and advance, the
                // advance to ordinal 2 relabels the button Close, and the click at ordinal 2 saves
                // and then closes.
                if (this._currentOptOrdinal >= this.OptionList.Count - 1)
                {
                    Close();
                }
                else
                {
                    this._currentOptOrdinal++;
                    ChangeOption(this._currentOptOrdinal);

                    if (this._currentOptOrdinal >= this.OptionList.Count - 1)
                    {
                        btnNavigate.Text = "Close";
                    }
                }

                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #endregion

        #region DataGridView

        /// <summary>
        /// Works as a one-shot: stopping first gives a single tick per CellEnter. It moves the
        /// current cell to the Value column of the same row. When Shift is held and the row isn't
        /// the first, it moves to the previous row's Value cell instead. Example: Shift+Tab from
        /// row 4's Value lands on row 4's Help cell, CellEnter starts the timer, and the tick moves
        /// to row 3's Value.
        /// </summary>
        private void tmrSetFocus_Tick(object sender, EventArgs e)
        {
            tmrSetFocus.Stop();
            if (dgvProperties.CurrentCell != null && dgvProperties.CurrentCell.RowIndex > -1)
            {
                if (_backTab && dgvProperties.CurrentCell.RowIndex > 0)
                {
                    this.dgvProperties.CurrentCell = this.dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex - 1].Cells[VALUE_COL_ORD];
                }
                else
                {
                    // 3 is the Value column's index, the same as VALUE_COL_ORD.
                    if (this.dgvProperties.CurrentCell.ColumnIndex != 3)
                    {
                        this.dgvProperties.CurrentCell = this.dgvProperties.Rows[dgvProperties.CurrentCell.RowIndex].Cells[VALUE_COL_ORD];
                    }
                }
            }
        }

        private void dgvProperties_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                // Keeps the Value cell locked in, holds the Units cell from being highlighted
                if (e.ColumnIndex != 3)
                {
                    // The move is left to the timer instead of being done here, because the grid
                    // is still handling its own current-cell change while CellEnter runs.
                    this.tmrSetFocus.Start();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Shows the property definition held in the Help cell's ToolTipText through the shared
        /// _gridTip, since the designer turns off the grid's own cell tooltips.
        /// </summary>
        private void dgvProperties_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex < 0) { return; }

                // Assign a kind-of-optimal length to tooltip display
                int dispTime = 5000;
                int position = 0;
                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    // Texts over 100 characters stay up 50 ms per character: 240 characters gives
                    // 12000 ms. Anything up to 100 characters keeps 5000 ms.
                    if (dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length > 100)
                    {
                        dispTime = dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText.Length * 50;
                    }
                    // x is the summed width of columns 0 through 2, which is the right edge of the
                    // Help column.
                    for (int i = 0; i <= HELP_COL_ORD; i++)
                    {
                        position += dgvProperties.Columns[i].Width;
                    }
                    // y counts rows from the first visible row, plus two, times the first row's
                    // height. Example: row 5 with row 3 at the top and 22-pixel rows gives
                    // (5-3+2)*22 = 88.
                    _gridTip.Show(dgvProperties.Rows[e.RowIndex].Cells[HELP_COL_ORD].ToolTipText, this.dgvProperties, position, (e.RowIndex - this.dgvProperties.FirstDisplayedScrollingRowIndex + 2) * this.dgvProperties.Rows[0].Height, dispTime);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvProperties_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                if (e.RowIndex < 0) { return; }

                if (e.ColumnIndex == HELP_COL_ORD)
                {
                    // Hides the tooltip when the pointer leaves a Help cell. Header positions (row
                    // index -1) are ignored above, as in CellMouseEnter.
                    _gridTip.Hide(this);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvProperties_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                // Changing events on cell-editing
                if (e.Control is ComboBox)
                {
                    ComboBox dropDown = e.Control as ComboBox;
                    // Widens the drop-down list to the widest item text plus one vertical
                    // scrollbar's width, so long possible values are not cut off. The width only
                    // ever grows.
                    if (dropDown.Items.Count > 0)
                    {
                        Font uniformFont = dropDown.Font;
                        Graphics g = dropDown.CreateGraphics();
                        int maxX = 0;
                        int tempX;
                        foreach (string item in dropDown.Items)
                        {
                            // The foreach casts each item to string, which matches combo cells
                            // bound to the string PossibleValues list.
                            tempX = Convert.ToInt32(Math.Ceiling(g.MeasureString(item.ToString(), uniformFont).Width));
                            if (tempX > maxX) { maxX = tempX; }
                        }
                        maxX += SystemInformation.VerticalScrollBarWidth;

                        if (maxX > dropDown.DropDownWidth) { dropDown.DropDownWidth = maxX; }
                    }
                }
                else if (e.Control is TextBox)
                {
                    // Only use this if looking for the changes after the user has finished typing (regardless of changing cells or not)
                    TextBox txtBox = e.Control as TextBox;
                    if (txtBox != null) 
                    {
                        // The grid reuses its editing controls across cells, so the handler is
                        // removed before being added again to keep a single subscription per
                        // control.
                        txtBox.TextChanged -= new EventHandler(EditingCell_TextValueChanged);
                        txtBox.TextChanged += new EventHandler(EditingCell_TextValueChanged);
                    }
                }

                // Capture when shift key is being pressed
                e.Control.KeyDown -= new KeyEventHandler(EditingCell_KeyDown);
                // These Shift handlers set _backTab, which tmrSetFocus_Tick reads to decide
                // whether to step back a row. They are detached and reattached for the same reuse
                // reason as the TextChanged handler.
                e.Control.KeyUp -= new KeyEventHandler(EditingCell_KeyUp);
                e.Control.KeyDown += new KeyEventHandler(EditingCell_KeyDown);
                e.Control.KeyUp += new KeyEventHandler(EditingCell_KeyUp);
                
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvProperties_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                // Validates only the edited Value cell. Passing the row makes
                // IsPropertyValueMissing skip the blank-value message, so an emptied cell is
                // reported only on navigation. The result is ignored because any message has
                // already been shown.
                if (e.ColumnIndex == VALUE_COL_ORD && e.RowIndex >= 0 && e.RowIndex < this.dgvProperties.Rows.Count) 
                {
                     IsCompleteAndValid(this.dgvProperties.Rows[e.RowIndex]); 
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvProperties_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            /* disables error message that pops up when an invalid value is attempted to be changed */
        }

        private void EditingCell_TextValueChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void EditingCell_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.ShiftKey) { _backTab = true; }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void EditingCell_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.ShiftKey) { _backTab = false; }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Refreshes the datagrid display when a new option is loaded, or a new option type selected
        /// </summary>
        private void RefreshGrid()
        {
            int currentIndex = 0;
            string value = string.Empty;
            bool IsEditable = false;
            string NonEditableValue = string.Empty;
            MigrationOptionType optType = (MigrationOptionType)this.cbOptionType.SelectedItem;

            // Detached so that ending an edit while the grid is cleared and rebuilt does not run
            // row validation against rows that are being replaced.
            this.dgvProperties.CellEndEdit -= new DataGridViewCellEventHandler(dgvProperties_CellEndEdit); // Don't re-enable this event until the grid has been rebuilt

            // Record what user has in the grid, then clear the grid out ...
            foreach (DataGridViewRow row in dgvProperties.Rows)
            {
                // ... and record entry to prevent data loss when switching back between option types
                foreach (MigrationProperty property in this._option.Props)
                {
                    // Matching is by the Name cell, and a null cell becomes an empty string.
                    if (property.Name != row.Cells[NAME_COL_ORD].Value.ToString()) { continue; }

                    property.SetValue((row.Cells[VALUE_COL_ORD].Value == null) ? string.Empty : row.Cells[VALUE_COL_ORD].Value.ToString());
                    break;
                }
            }
            dgvProperties.Rows.Clear();

            // Rows are added in DisplayOrder. currentIndex equals each new row's index because the
            // grid was emptied above.
            foreach (MigrationProperty prop in this._option.Props.OrderBy(prop => prop.DisplayOrder).ToList())
            {
                // A property missing from the type's IsEditable map counts as editable.
                // NonEditableValue stays empty unless the type supplies one.
                IsEditable = !optType.PhysicalPropertyTypeIsEditable.ContainsKey(prop.TypeID) || optType.PhysicalPropertyTypeIsEditable[prop.TypeID];
                NonEditableValue = optType.PhysicalPropertyTypeNonEditableValues.ContainsKey(prop.TypeID) ? optType.PhysicalPropertyTypeNonEditableValues[prop.TypeID] : string.Empty;

                // Skip properties tagged with 'NA' to begin with that are NOT editable.
                if (!IsEditable && NonEditableValue.ToUpper() == "NA") { prop.SetValue(NonEditableValue); continue; }

                // Only properties that the selected type lists get a row.
                if (optType.PhysicalPropertyTypeIDs.Contains(prop.TypeID))
                {
                    dgvProperties.Rows.Add();

                    dgvProperties.Rows[currentIndex].Cells[NAME_COL_ORD].Value = prop.Name;
                    dgvProperties.Rows[currentIndex].Cells[NAME_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                    dgvProperties.Rows[currentIndex].Cells[NAME_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;

                    dgvProperties.Rows[currentIndex].Cells[UNIT_COL_ORD].Value = prop.Units;
                    dgvProperties.Rows[currentIndex].Cells[UNIT_COL_ORD].Style.ForeColor = SystemColors.WindowText;
                    dgvProperties.Rows[currentIndex].Cells[UNIT_COL_ORD].Style.SelectionForeColor = SystemColors.WindowText;

                    value = prop.Value;
                    
                    // Explicitly declare which column has drop downs if supposed to
                    if (prop.PossibleValues.Count > 0 && IsEditable != false)
                    {
                        // A new combo cell replaces the default text cell for an editable property
                        // with allowed values. Example: PossibleValues [A, B] with a stored value
                        // of "" or "C" shows A, because the cell falls back to the first entry
                        // when the stored value is not in the list.
                        DataGridViewComboBoxCell cmbCell = new DataGridViewComboBoxCell();
                        cmbCell.DataSource = prop.PossibleValues;
                        cmbCell.Value = value;

                        if(!prop.PossibleValues.Contains(value)) { cmbCell.Value = prop.PossibleValues[0]; }

                        dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD] = cmbCell;
                    }
                    else
                    {
                        // A non-editable property always shows the type's fixed value. An editable
                        // one holding NA, in any case, shows blank so the user must supply a real
                        // value.
                        if (IsEditable == false && value != NonEditableValue) { value = NonEditableValue; }
                        dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].Value = (value.ToUpper() == "NA" && IsEditable != false) ? "" : value;
                    }
                    // Non-editable cells are read-only and grayed. Both back colors are set to
                    // Window, so the selected Value cell is not highlighted.
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].ReadOnly = (IsEditable == false);
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].Style.ForeColor = (IsEditable == true) ? SystemColors.WindowText : SystemColors.GrayText;
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].Style.SelectionForeColor = (IsEditable == true) ? SystemColors.WindowText : SystemColors.GrayText;
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].Style.BackColor = SystemColors.Window;
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].Style.SelectionBackColor = SystemColors.Window;

                    dgvProperties.Rows[currentIndex].Cells[NAME_COL_ORD].ToolTipText = string.Empty;
                    dgvProperties.Rows[currentIndex].Cells[UNIT_COL_ORD].ToolTipText = string.Empty;
                    // The Help cell's ToolTipText holds the definition for CellMouseEnter, with
                    // each <NL> marker turned into a newline and the text passed through
                    // SetToolTipTextWidth with 100.
                    dgvProperties.Rows[currentIndex].Cells[HELP_COL_ORD].ToolTipText = prop.Definition.Replace("<NL>", Environment.NewLine).SetToolTipTextWidth(100);
                    dgvProperties.Rows[currentIndex].Cells[VALUE_COL_ORD].ToolTipText = string.Empty;
                    currentIndex++;
                }
                else
                {
                    if (IsEditable == false) { prop.SetValue(NonEditableValue); }
                }
            }

            // Reload stored values
            foreach (DataGridViewRow row in dgvProperties.Rows)
            {
                // Only blank cells are refilled, and only from an entry whose OptTypeID equals the
                // option's current TypeID, so values already in the grid are not replaced.
                if (row.Cells[VALUE_COL_ORD].Value == null || String.IsNullOrEmpty(row.Cells[VALUE_COL_ORD].Value.ToString()))
                {
                    foreach (MigrationProperty prop in OptionList[_currentOptOrdinal].Props)
                    {
                        if (prop.Name != row.Cells[NAME_COL_ORD].Value.ToString()) { continue; }

                        foreach (MigrationSavedPropValue val in SavedPropValues)
                        {
                            if (val.OptID == OptionList[_currentOptOrdinal].ID && val.OptTypeID == OptionList[_currentOptOrdinal].TypeID && val.PropTypeID == prop.TypeID)
                            {
                                row.Cells[VALUE_COL_ORD].Value = val.Value;
                                break;
                            }
                        }

                        break;
                    }
                }
            }

            // With no rows, for example a type that lists none of the option's properties, the
            // grid and its label are hidden.
            dgvProperties.Visible = (dgvProperties.Rows.Count > 0);
            lblProperties.Visible = dgvProperties.Visible;

            this.dgvProperties.CellEndEdit += new DataGridViewCellEventHandler(dgvProperties_CellEndEdit);
        }
        #endregion

        #endregion

        #region Validation Methods

        /// <summary>
        /// Gets the MigrationProperty object for the given datagrid row (by using the name column as the unique key)
        /// </summary>
        /// <param name="r">The datagrid row</param>
        /// <returns>The matching MigrationProperty object</returns>
        private MigrationProperty GetPropertyForRow(DataGridViewRow r)
        {
            // Returns null for a missing row or an index beyond the option's property count.
            // Otherwise it returns the first property whose Name equals the row's Name cell, or
            // null if none does.
            if (r == null || r.Index < 0 || r.Index > this._option.Props.Count - 1) { return null; }

            return _option.Props.Where(p => p.Name == r.Cells[NAME_COL_ORD].Value.ToString()).FirstOrDefault();
        }

        /// <summary>
        /// Checks if all but the current property value have been populated in the master grid
        /// </summary>
        /// <returns>Boolean</returns>
        private bool AreAllButCurrentPhysicalPropertyGridValuesPopulated()
        {
            // Returns false at the first row other than the current one whose Value is null or
            // empty. An empty grid returns true.
            foreach (DataGridViewRow row in this.dgvProperties.Rows)
            {
                if (row != this.dgvProperties.CurrentRow && (row.Cells[VALUE_COL_ORD].Value == null || String.IsNullOrEmpty(row.Cells[VALUE_COL_ORD].Value.ToString()))) { return false; }
            }

            return true;
        }

        /// <summary>
        /// Checks if a row has been completed and has valid values
        /// </summary>
        /// <param name="PropRow">The supplied row</param>
        /// <returns>Boolean</returns>
        private bool IsCompleteAndValid(DataGridViewRow PropRow = null)
        {
            // Called with no row, every row must be filled and pass validation. Called with a row,
            // only that row is checked and a blank value is not reported. Either way, validation
            // receives the (XmlName, value) pairs of every row.
            MigrationProperty prop = null;
            MigrationOptionType optType = (MigrationOptionType)this.cbOptionType.SelectedItem;
            IList<System.Tuple<string,string>> masterPropVals = new List<System.Tuple<string, string>>();

            if (PropRow == null)
            {
                // Check for all property values
                foreach (DataGridViewRow row in this.dgvProperties.Rows)
                {
                    if (this.IsPropertyValueMissing(row, false)) { return false; }
                }
            }
            else
            {
                // Check only this property's value
                if (this.IsPropertyValueMissing(PropRow, true)) { return false; }
            }

            // Add all prop types and values to the master list
            foreach (DataGridViewRow row in this.dgvProperties.Rows)
            {
                // Each pair uses the property's XmlName and the cell text, with null becoming
                // empty.
                prop = this.GetPropertyForRow(row);
                masterPropVals.Add(System.Tuple.Create<string, string>(prop.XmlName, (row.Cells[VALUE_COL_ORD].Value == null) ? String.Empty : row.Cells[VALUE_COL_ORD].Value.ToString()));
            }


            // Check for property validation
            if (PropRow == null)
            {
                foreach (DataGridViewRow row in this.dgvProperties.Rows)
                {
                    prop = this.GetPropertyForRow(row);
                    // The outcome is read from XMLMethods.PropertyValidationErrors after each
                    // call. The first row with errors ends the loop and is reported with a 1-based
                    // number, so grid row index 0 appears as row #1.
                    XMLMethods.ValidatePhysicalPropertyValues(this._option.CatID, optType.XmlName, masterPropVals, prop.XmlName, prop.Name, this.cmd, true);

                    if (!String.IsNullOrEmpty(XMLMethods.PropertyValidationErrors))
                    {
                        MessageBox.Show("Invalid value in row #" + (row.Index + 1).ToString() + " (Property '" + row.Cells[NAME_COL_ORD].Value.ToString() + "')" + Environment.NewLine + Environment.NewLine + XMLMethods.PropertyValidationErrors, "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;
                    }
                }
            }
            else
            {
                prop = this.GetPropertyForRow(PropRow);
                // Same check for the single row, again passing every row's values in
                // masterPropVals.
                XMLMethods.ValidatePhysicalPropertyValues(this._option.CatID, optType.XmlName, masterPropVals, prop.XmlName, prop.Name, this.cmd, true);

                if (!String.IsNullOrEmpty(XMLMethods.PropertyValidationErrors))
                {
                    MessageBox.Show("Invalid value in row #" + (PropRow.Index + 1).ToString() + " (Property '" + PropRow.Cells[NAME_COL_ORD].Value.ToString() + "')" + Environment.NewLine + Environment.NewLine + XMLMethods.PropertyValidationErrors, "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Checks if a properly value is missing from a given row
        /// </summary>
        /// <param name="r">The row to check</param>
        /// <returns>Boolean</returns>
        private bool IsPropertyValueMissing(DataGridViewRow r, bool SuppressMissingCheck)
        {
            // Returns true when the row must block saving: its Value is null or empty, or an
            // editable property holds NA in any case. SuppressMissingCheck silences only the
            // blank-value message; the NA message is always shown.
            MigrationProperty prop = null;
            MigrationOptionType optType = (MigrationOptionType)this.cbOptionType.SelectedItem;

            // Make sure a value exists in the row
            if (r.Cells[VALUE_COL_ORD].Value == null || String.IsNullOrEmpty(r.Cells[VALUE_COL_ORD].Value.ToString()))
            {
                // Restores the normal cursor before a message box can appear.
                Cursor.Current = Cursors.Default;

                if (!SuppressMissingCheck)
                {
                    MessageBox.Show("Property '" + r.Cells[NAME_COL_ORD].Value + "' is missing a value.  You must assign it a valid value.", "Property Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                return true;
            }

            // Make sure that 'NA' is not being used for a drop down.
            prop = this.GetPropertyForRow(r);
            // The IsEditable lookup uses the indexer, so the property's type ID must be a key in
            // the selected type's map. Rows exist only for IDs in PhysicalPropertyTypeIDs, which
            // RefreshOptionTypeList fills alongside this map.
            if (prop != null && optType.PhysicalPropertyTypeIsEditable[prop.TypeID] && (r.Cells[VALUE_COL_ORD].Value != null) && (r.Cells[VALUE_COL_ORD].Value.ToString().ToUpper() == "NA"))
            {
                Cursor.Current = Cursors.Default;

                MessageBox.Show("'NA' is not a valid value for property '" + r.Cells[NAME_COL_ORD].Value + "'.  You must assign it a valid value.", "Property Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);

                return true;
            }

            return false;
        }

        #endregion

        #region Utility Methods

        /// <summary>
        /// Initializes the form to work on the selected option
        /// </summary>
        /// <param name="OptionListOrdinal">The selected option</param>
        private void ChangeOption(int OptionListOrdinal)
        {
            // Because the grid is cleared first, the SelectedIndexChanged handler triggered
            // further down finds no rows and saves nothing against the new option.
            this.dgvProperties.Rows.Clear();

            // Get the selected option's object
            this._option = this.OptionList[OptionListOrdinal];
            this.txtName.Text = @"[" + this._option.CatName + @"]  " + this._option.Name;
            // The title shows a 1-based position: ordinal 1 out of four options reads 2/4.
            this.Text = @"BEopt Migration Wizard " + (OptionListOrdinal + 1).ToString() + @"/" + this.OptionList.Count().ToString();

            // Load the option types for this selected option's category
            this.cbOptionType.SelectedIndexChanged -= new EventHandler(cbOptionType_SelectedIndexChanged);
            // The handler stays detached while the list is reloaded and rebound. Rebinding
            // DataSource changes the selection, and the handler would otherwise write a type ID
            // into _option before the intended type is settled.
            RefreshOptionTypeList(this._option.CatID);
            // The None type stays selectable only for an option whose current type is None.
            if (this._option.TypeName != "None") 
            {
                this.cbOptionType.DataSource = (from ot in this.OptionTypeList
                                                where ot.Name != "None" // Don't need the "None" option type in this list
                                                orderby ot.Name
                                                select ot).ToList();
            }
            else
            {
                this.cbOptionType.DataSource = (from ot in this.OptionTypeList
                                                orderby ot.Name
                                                select ot).ToList();
            }

            this.cbOptionType.DisplayMember = "Name";
            this.cbOptionType.ValueMember = "ID";
            // With a single type there is nothing to choose, so the selector is hidden and the
            // option takes that type. Otherwise an unset TypeID of 0 falls back to
            // DefaultOptionTypeID.
            if(this.cbOptionType.Items.Count == 1)
            {
                this.cbOptionType.Visible = false;
                this.lblOptionType.Visible = false;
                this.cbOptionType.TabStop = false;
                this.lblOptionType.TabStop = false;
                this._option.TypeID = ((MigrationOptionType)cbOptionType.Items[0]).ID;
            }
            else
            {
                this.cbOptionType.Visible = true;
                this.lblOptionType.Visible = true;
                this.cbOptionType.TabStop = true;
                this.lblOptionType.TabStop = true;
                if (this._option.TypeID == 0) { this._option.TypeID = this._option.DefaultOptionTypeID; }
            }
            // Reattached before the selection below, so that changing SelectedItem runs the
            // handler, which sets TypeID and TypeName and calls RefreshGrid.
            this.cbOptionType.SelectedIndexChanged += new EventHandler(cbOptionType_SelectedIndexChanged);

            // Set the currently assigned combobox item (which will automatically refresh the grid table.
            if (this.cbOptionType.SelectedIndex == -1 || ((MigrationOptionType)this.cbOptionType.SelectedItem).ID != this._option.TypeID)
            {
                // Looks the type up in the full list. If nothing ends up selected, the first item
                // is chosen, which also fires the handler.
                this.cbOptionType.SelectedItem = this.OptionTypeList.Where(ot => ot.ID == this._option.TypeID).FirstOrDefault();
                if (this.cbOptionType.SelectedIndex == -1) { this.cbOptionType.SelectedIndex = 0; }
            }
            else
            {
                // this refresh isn't mandatory, but it is to be safe
                RefreshGrid();
            }

            // Get the xml schema for the relevant option category
            XMLMethods.ReInitialize(this.cmd, this._option.CatID);
        }

        /// <summary>
        /// Saves the physical prop values, and updates the option's type
        /// </summary>
        private void SaveOption()
        {
            // Copies the grid into Props first, so the UPDATEs write what is on screen. Properties
            // without a row keep whatever value RefreshGrid or the constructor left.
            foreach (DataGridViewRow row in this.dgvProperties.Rows)
            {
                // Record current grid state to local list.
                foreach (MigrationProperty prop in this._option.Props)
                {
                    if (prop.Name != row.Cells[NAME_COL_ORD].Value.ToString()) { continue; }

                    prop.SetValue((row.Cells[VALUE_COL_ORD].Value == null) ? string.Empty : row.Cells[VALUE_COL_ORD].Value.ToString());
                    break;
                }
            }

            // Store the local property values in the database
            this.cmd.Parameters.Clear();
            // Parameters[1] and [2] below are @PropTypeID and @Value by position, so the Add order
            // matters. Every property of the option is written, including ones the selected type
            // does not show.
            this.cmd.CommandText = "UPDATE PhysicalProperty SET PhysicalPropertyValue = @Value WHERE OptionGUID = @OptionID AND PhysicalPropertyTypeID = @PropTypeID;";
            this.cmd.Parameters.Add(new SQLiteParameter("@OptionID", this._option.ID));
            this.cmd.Parameters.Add(new SQLiteParameter("@PropTypeID"));
            this.cmd.Parameters.Add(new SQLiteParameter("@Value"));
            foreach (MigrationProperty prop in this._option.Props)
            {
                this.cmd.Parameters[1].Value = prop.TypeID;
                this.cmd.Parameters[2].Value = prop.Value;
                this.cmd.ExecuteNonQuery();
            }

            // Store selected option type (and mark the option as migrated if needed)
            this.cmd.Parameters.Clear();
            // With type validation on, the name gets the five-character prefix unless it already
            // starts with it, so repeated saves add it only once. FormClosing's type count looks
            // for names still missing it.
            if (ValidateOptionTypesOnExit)
            {
                cmd.CommandText = "UPDATE Option SET CategoryOptionTypeID = @OptionTypeID, OptionName = CASE WHEN SUBSTR(OptionName, 1, 5) = '|~^~|' THEN OptionName ELSE '|~^~|' || OptionName END WHERE OptionGUID = @OptionID;";
            }
            else
            {
                cmd.CommandText = "UPDATE Option SET CategoryOptionTypeID = @OptionTypeID WHERE OptionGUID = @OptionID;";
            }
            this.cmd.Parameters.Add(new SQLiteParameter("@OptionID", this._option.ID));
            // The type ID is taken from the selector's current item, not from _option.TypeID.
            this.cmd.Parameters.Add(new SQLiteParameter("@OptionTypeID", ((MigrationOptionType)this.cbOptionType.SelectedItem).ID));
            this.cmd.ExecuteNonQuery();

            // Cleanup
            this.cmd.Parameters.Clear();
        }


        /// <summary>
        /// Refreshes the list of option types for this category
        /// </summary>
        /// <param name="CatID">The option category</param>
        private void RefreshOptionTypeList(int CatID)
        {
            int PhysPropTypeID;
            MigrationOptionType optType = null;

            // Load the names of the option types and the unique key, while saving the option type name for the form label afterwards
            this.cmd.Parameters.Clear();
            // Rebuilds OptionTypeList with newly constructed MigrationOptionType objects for the
            // category, ordered by name. A second query then fills each type's property
            // collections.
            this.cmd.CommandText = "SELECT CategoryOptionTypeID, CategoryOptionTypeName, XmlName FROM CategoryOptionType WHERE CategoryID = @CategoryID ORDER BY CategoryOptionTypeName;";
            this.cmd.Parameters.Add(new SQLiteParameter("@CategoryID", CatID));
            this.OptionTypeList.Clear();
            using (SQLiteDataReader dr = this.cmd.ExecuteReader())
            {
                if (dr.HasRows)
                {
                    while (dr.Read())
                    {
                        this.OptionTypeList.Add(new MigrationOptionType(dr.GetInt32(0), dr.GetString(1), dr.GetString(2)));
                    }
                }
            }

            // Load the properties for all the option types
            int OptTypeID = 0; // initial value
            // Rows are ordered by type name, which keeps each type's rows adjacent. optType is
            // looked up again only when the type ID differs from the previous row's, and OptTypeID
            // starts at 0, so the first row triggers a lookup unless a type's ID is 0.
            this.cmd.CommandText = "SELECT OTPT.PhysicalPropertyTypeID, OTPT.IsEditable, OTPT.ValueWhenNotEditable, OTPT.CategoryOptionTypeID " +
                                    "FROM CategoryOptionTypePhysicalPropertyType OTPT JOIN CategoryOptionType OT ON OT.CategoryOptionTypeID = OTPT.CategoryOptionTypeID " +
                                    "WHERE OT.CategoryID = @CategoryID ORDER BY OT.CategoryOptionTypeName;";
            using (SQLiteDataReader dr = this.cmd.ExecuteReader())
            {
                if (dr.HasRows)
                {
                    while (dr.Read())
                    {
                        if (OptTypeID != dr.GetInt32(3)) { OptTypeID = dr.GetInt32(3); optType = this.OptionTypeList.Where(t => t.ID == OptTypeID).FirstOrDefault(); }
                        PhysPropTypeID = dr.GetInt32(0);
                        // Each row adds its property type ID to the three per-type collections
                        // that RefreshGrid and IsPropertyValueMissing consult.
                        optType.PhysicalPropertyTypeNonEditableValues.Add(PhysPropTypeID, dr.GetString(2));
                        optType.PhysicalPropertyTypeIsEditable.Add(PhysPropTypeID, dr.GetBoolean(1));
                        optType.PhysicalPropertyTypeIDs.Add(PhysPropTypeID);
                    }
                }
            }
        }

        #endregion
    }
}
