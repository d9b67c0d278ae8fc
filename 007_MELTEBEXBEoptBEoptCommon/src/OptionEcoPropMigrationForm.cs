/*
 * Loads user-defined options and their physical properties from a SQLite database through a
 * caller-supplied command, then lets the user step through those options one at a time in a wizard
 * dialog with a material-cost grid and a labor-cost grid. The constructor runs two queries on the
 * same command: the first builds OptionList in category-group, category and option display order,
 * and the second fills each option's EcoProps list using an @ID parameter. On Load the form
 * selects ordinal 0, and each navigate click calls SaveOption and then either shows the next
 * option or closes after the last one. Handlers for both grids write to the same fields
 * (_currentRow and _currentEditingRowDatasetName), which the context menu and
 * ResetDatasetForComboBox read back.
 */
namespace MELTEBEX.BEopt.BEoptCommon
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data.SQLite;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;

    public partial class OptionEcoPropMigrationForm : Form
    {
        #region "Declarations"
        /// <summary>
        /// Combo text for the create-a-source entry; a row whose first cell holds exactly this text
        /// counts as having no cost source, so the Clear Costs menu is cancelled for it.
        /// </summary>
        private const string NewDataset = "New Cost Source...";

        /// <summary>
        /// Index into OptionList of the option on screen; it stays -1 until Load sets it to 0, and
        /// btnNavigate_Click only ever increases it by one.
        /// </summary>
        int _currentOptOrdinal = -1;
        /// <summary>
        /// Set by the row handlers of both grids, so it refers to whichever grid's row was touched
        /// last; the context menu check and DeleteRow read it.
        /// </summary>
        DataGridViewRow _currentRow = null;
        /// <summary>
        /// Cost-source name captured when a combo editor opens; RowEnter clears it, and
        /// ResetDatasetForComboBox restores the combo to it, or to no selection when empty.
        /// </summary>
        string _currentEditingRowDatasetName;
        /// <summary>
        /// Filled once in the constructor and not reloaded afterwards; each MigrationOption carries
        /// its own EcoProps list.
        /// </summary>
        IList<MigrationOption> OptionList = new List<MigrationOption>();

        SQLiteCommand cmd;

        #endregion

        #region "Constructors & Destructors"

        public OptionEcoPropMigrationForm(SQLiteCommand Cmd)
        {
           // Controls are created first, so the form is usable even when a query below fails and
           // the catch leaves OptionList empty or only partly filled.
           InitializeComponent();
           
           try
           {

            this.cmd = Cmd;

            // Removes any parameters the caller left on the shared command, so the first query
            // runs with none.
            cmd.Parameters.Clear();
            // Names beginning with the five-character marker '|~^~|' have it cut off by SUBSTR
            // from position 6. Only user-defined options are kept, and marked options only when
            // some linked physical property has a NULL or blank trimmed value. The LEFT JOIN to
            // PhysicalProperty can produce one row per property, and DISTINCT collapses them
            // because no property column is selected. A missing option type becomes 0 and ''.
            cmd.CommandText = "SELECT DISTINCT O.OptionGUID, CASE WHEN SUBSTR(O.OptionName, 1, 5) = '|~^~|' THEN SUBSTR(O.OptionName, 6) ELSE O.OptionName END AS OptName, " +
                "IFNULL(O.CategoryOptionTypeID, 0) CategoryOptionTypeID, IFNULL(OT.CategoryOptionTypeName, '') CategoryOptionTypeName, " +
                "O.CategoryID, C.CategoryName, C.DefaultOptionTypeID " +
                "FROM Option O LEFT JOIN CategoryOptionType OT ON O.CategoryOptionTypeID = OT.CategoryOptionTypeID JOIN Category C ON O.CategoryID = C.CategoryID " +
                "JOIN CategoryGroup G ON C.CategoryGroupID = G.CategoryGroupID LEFT JOIN PhysicalProperty P ON O.OptionGUID = P.OptionGUID " +
                "WHERE O.IsUserDefined = 1 AND (SUBSTR(O.OptionName, 1, 5) <> '|~^~|' OR (P.PhysicalPropertyGUID IS NOT NULL AND TRIM(IFNULL(P.PhysicalPropertyValue, '')) = '')) " +
                "ORDER BY G.DisplayOrder, C.DisplayOrder, O.DisplayOrder;";

            using (var reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // Reader ordinals follow the SELECT list: GUID, name, type ID, type name,
                        // category ID, category name, default type ID. A NULL in a column read
                        // without IFNULL makes its getter throw, and the catch below then stops
                        // loading.
                        OptionList.Add(new MigrationOption(reader.GetGuid(0), reader.GetString(1), reader.GetInt32(2), reader.GetString(3), reader.GetInt32(4), reader.GetString(5), reader.GetInt32(6)));
                    }
                }
            }

             // Reads every property of one option, sorted by its type's DisplayOrder;
             // PhysicalPropertyValue is the only column that gets a NULL check when read.
             cmd.CommandText = "SELECT P.PhysicalPropertyGUID, PT.PropertyTypeName, PT.Units, PT.DisplayOrder, P.PhysicalPropertyValue, " +
                                "P.PhysicalPropertyTypeID, PT.Definition, PT.xmlName FROM PhysicalProperty P JOIN PhysicalPropertyType PT " +
                                "ON P.PhysicalPropertyTypeID = PT.PhysicalPropertyTypeID WHERE P.OptionGUID = @ID ORDER BY PT.DisplayOrder;";
             cmd.Parameters.Clear();
             // One parameter object is added once and only its Value changes per option, so the
             // same command text is reused for every iteration.
             cmd.Parameters.Add(new SQLiteParameter("@ID"));

            foreach (var tmpOpt in OptionList)
            {
                cmd.Parameters[0].Value = tmpOpt.ID;
                using (var reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            // A NULL value becomes String.Empty; the other seven columns are read
                            // directly and must be non-NULL for the load to continue.
                            tmpOpt.EcoProps.Add(new MigrationEcoProp(reader.GetGuid(0), reader.GetString(1), reader.GetString(2), reader.GetInt32(3), reader.IsDBNull(4) ? String.Empty : reader.GetString(4), reader.GetInt32(5), reader.GetString(6), reader.GetString(7)));
                        }
                    }
                }
            }
           }

           catch (Exception ex)
           {
               // Errors from either query are shown, not rethrown, so construction completes and
               // the form opens with whatever options were loaded before the failure.
               ErrorDisplayForm.ShowError(ex);
           }
        }

        #endregion

        #region "Events"

        private void OptionEcoPropMigrationForm_Load(object sender, EventArgs e)
        {
            try
            {
                // Starts at the first option; with an empty OptionList, ChangeOption still
                // receives 0.
                _currentOptOrdinal = 0;
                ChangeOption(_currentOptOrdinal);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void OptionEcoPropMigrationForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // Every close that reaches this line reports OK to the code that showed the
                // dialog, whether or not the last option was reached.
                this.DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void cmsEcoPropRow_Opening(object sender, CancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // The checks run left to right and stop at the first true one, so the null tests
                // guard the ToString calls after them. The menu stays open only for an editable
                // row whose editable first cell holds a non-empty value other than NewDataset.
                if ((_currentRow == null) || (_currentRow.ReadOnly) || (_currentRow.Cells[0] == null) || (_currentRow.Cells[0].ReadOnly)
                    || (_currentRow.Cells[0].Value == null) || String.IsNullOrEmpty(_currentRow.Cells[0].Value.ToString())
                    || (_currentRow.Cells[0].Value.ToString() == NewDataset))
                {
                    e.Cancel = true;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
         }

        private void deleteRowToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // Works on the row stored in _currentRow, which may belong to either grid; the
                // Opening check above has already rejected null, read-only or empty rows.
                DeleteRow(_currentRow);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
         }    

        private void cbMeasure_DrawItem(object sender, DrawItemEventArgs e)
        {
            try
            {
                // A negative index is passed when the combo has no item to draw, so the method
                // returns before doing anything else.
                if (e.Index < 0)
                {
                    return;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
         }

        private void cbMeasure_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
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
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // The help file name comes from application settings and is resolved against the
                // startup folder; the topic ID string is passed unchanged.
                string HelpFile = Path.Combine(ApplicationInfo.StartupPath, MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.HelpFile);
                System.Windows.Forms.Help.ShowHelp(this, HelpFile, HelpNavigator.TopicId, "17");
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
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // If SaveOption or ChangeOption throws, the reset at the end of the try block is
                // skipped.
                Cursor.Current = Cursors.WaitCursor;
                SaveOption();
                // With three options (ordinals 0 to 2): a click at 0 moves to 1; a click at 1
                // moves to 2 and renames the button Close; a click at 2 closes. With zero or one
                // option the first click closes, because 0 >= Count - 1 holds.
                if (_currentOptOrdinal >= OptionList.Count - 1)
                {
                    // if at end, close
                    this.Close();
                }
                else
                {
                    _currentOptOrdinal = _currentOptOrdinal + 1;
                    ChangeOption(_currentOptOrdinal);
                    if (_currentOptOrdinal >= OptionList.Count - 1)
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
        
        private void dgvOptEcoProps_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvOptEcoProps_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvOptEcoProps_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Returning without setting any flags swallows the grid's data errors for this grid.
            return;
        }

        #region "EcoPropGrid Events"

        private void dgvOptEcoProps_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // A header cell reports RowIndex -1, so header clicks leave the previous
                // _currentRow in place instead of indexing Rows with -1.
                if (e.RowIndex < 0)
                {
                    return;
                }
                _currentRow = dgvOptEcoProps.Rows[e.RowIndex];
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvOptEcoProps_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                if (e.RowIndex < 0)
                {
                    return;
                }

                _currentRow = dgvOptEcoProps.Rows[e.RowIndex];
                // Entering a row forgets the cost source remembered from the previous row, so a
                // stale name is not restored into this row's combo.
                _currentEditingRowDatasetName = String.Empty;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvOptEcoProps_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // Only combo-box editors with at least one item are hooked; an empty list leaves
                // both the remembered name and the subscriptions unchanged.
                if (e.Control is ComboBox)
                {
                    ComboBox tmp = e.Control as ComboBox;
                    if (tmp.Items.Count > 0)
                    {
                        // Records the selection at the start of the edit so that
                        // ResetDatasetForComboBox can return the combo to it.
                        _currentEditingRowDatasetName = tmp.SelectedItem == null ? String.Empty : tmp.SelectedItem.ToString();
                        // DataGridView reuses its editing control across edits, so each handler is
                        // removed before being added to keep exactly one subscription per event.
                        tmp.SelectedIndexChanged -= new EventHandler(EditingCell_EcoComboValueChanged);
                        tmp.SelectedIndexChanged += new EventHandler(EditingCell_EcoComboValueChanged);
                        tmp.DropDown -= new EventHandler(combo_DropDown);
                        tmp.DropDown += new EventHandler(combo_DropDown);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void EditingCell_EcoComboValueChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        #endregion

        #region "MeasureEcoPropGrid Events"
        private void dgvMeasureEcoProps_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void dgvMeasureEcoProps_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Same as the material grid: data errors from the labor grid are swallowed without further
        /// handling.
        /// </summary>
        private void dgvMeasureEcoProps_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            return;
        }

        private void dgvMeasureEcoProps_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                if (e.RowIndex < 0)
                {
                    return;
                }
                // Overwrites the same _currentRow the material grid uses, so the context menu acts
                // on the labor grid after a click here.
                _currentRow = dgvMeasureEcoProps.Rows[e.RowIndex];
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvMeasureEcoProps_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                if (e.RowIndex < 0)
                {
                    return;
                }

                _currentRow = dgvMeasureEcoProps.Rows[e.RowIndex];

                // As in the material grid, the remembered cost source is cleared when a labor row
                // is entered.
                _currentEditingRowDatasetName = String.Empty;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void dgvMeasureEcoProps_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                if (e.Control is ComboBox)
                {
                    ComboBox tmp = e.Control as ComboBox;
                    if (tmp.Items.Count > 0)
                    {
                        // Writes the same field as the material grid's editor handler, so it holds
                        // the name from whichever grid last opened a combo editor.
                        _currentEditingRowDatasetName = tmp.SelectedItem == null ? String.Empty : tmp.SelectedItem.ToString();
                        // Hooks the labor-specific handler, which ResetDatasetForComboBox detaches
                        // when called with IsOptionGrid false.
                        tmp.SelectedIndexChanged -= new EventHandler(EditingCell_MeasureComboValueChanged);
                        tmp.SelectedIndexChanged += new EventHandler(EditingCell_MeasureComboValueChanged);
                        tmp.DropDown -= new EventHandler(combo_DropDown);
                        tmp.DropDown += new EventHandler(combo_DropDown);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void EditingCell_MeasureComboValueChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        #endregion

        #region "EcoPropGrid Event Support Methods"
        private void combo_DropDown(object sender, EventArgs e)
        {
            try
            {
                ComboBox tmp = (ComboBox)sender;
                // Each time the list drops down, the editing combo's background is set back to the
                // normal window color.
                tmp.BackColor = SystemColors.Window;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        #endregion

        #endregion

        #region "Support Methods"

        private void ChangeOption(int OptionListOrdinal)
        {
        }

        private void SaveOption()
        {
            try
            {

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void RePopulateOptionEcoPropGrid()
        {
            try
            {

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void RePopulateMeasureEcoPropGrid()
        {
            try
            {
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void CreateDataset(ComboBox combo, DataGridView grid)
        {
        }

        private void ResetDatasetForComboBox(ComboBox combo, bool IsOptionGrid)
        {
            // The grid-specific handler is detached before the selection is changed, so setting
            // SelectedIndex or SelectedItem here does not run it, and it is reattached afterwards.
            if (IsOptionGrid)
            {
                combo.SelectedIndexChanged -= new EventHandler(EditingCell_EcoComboValueChanged);
            }
            else
            {
                combo.SelectedIndexChanged -= new EventHandler(EditingCell_MeasureComboValueChanged);
            }
            // An empty remembered name clears the selection with index -1 rather than searching
            // the list for an empty string.
            if (String.IsNullOrEmpty(_currentEditingRowDatasetName))
            {
                combo.SelectedIndex = -1;
            }
            else
            {
                combo.SelectedItem = _currentEditingRowDatasetName;
            }
            if (IsOptionGrid)
            {
                combo.SelectedIndexChanged += new EventHandler(EditingCell_EcoComboValueChanged);
            }
            else
            {
                combo.SelectedIndexChanged += new EventHandler(EditingCell_MeasureComboValueChanged);
            }
        }

        private void RepopulateEcoPropGridComboBoxes()
        {
        }

        private string GetEcoPropTypeNameFromColumnName(string ColName)
        {
            string tmpSub = String.Empty;

            // Takes everything after the first "~"; if there is none, IndexOf returns -1 and
            // Substring(0) keeps the whole name.
            tmpSub = ColName.Substring(ColName.IndexOf("~") + 1);
            // Trace: "Cat~Cost|3" becomes "Cost|3", "|" is found at 4, and the result is "Cost". A
            // "|" at position 0 is kept because the test is > 0.
            if (tmpSub.LastIndexOf("|") > 0)
            {
                tmpSub = tmpSub.Substring(0, tmpSub.LastIndexOf("|"));
            }

            return tmpSub;
        }

        private string GetSubColumnOrdinalFromColumnName(string ColName)
        {
            // Trace: "Cat~Cost|3" gives "3"; a name without "|" makes IndexOf return -1, so the
            // whole name comes back.
            return ColName.Substring(ColName.IndexOf("|") + 1);
        }

        private bool DeleteRow(DataGridViewRow r)
        {
            return false;
        }

        private bool IsOptionValid()
        {
            return true;
        }

        private bool AreEconomicPropertiesValid()
        {
            return false;
        }

        
        #endregion
    }
}
