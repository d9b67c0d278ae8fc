/*
 * Lets the user choose, within a cost group, which economic dataset supplies each cost or lifetime
 * property of a category's options and measures, and save, copy, load, delete or set the default
 * group. ChangeGroup and ChangeCategory rebuild both grids through RefreshGrids, InitializeGrid
 * and the Populate methods. Cell background colors hold the selection state: SelectCell sets them
 * and updates the group, while IsMissingSelection, FlagProblems and SetCatProblems read them back
 * into _categoryIDsWithMissingSelections, which drives the red highlighting and
 * GoToFirstMissingSelection. Both grids draw two header bands sized lazily by CalcHeaderHeight.
 * Closing saves or restores the snapshots and, once no group is left incomplete, unlocks the
 * library.
 */
namespace MELTEBEX.BEopt.UICS {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using MELTEBEX.BEopt.BEoptCommon;
    using MELTEBEX.BEopt.ObjLibCS;

    /// <summary>
    /// Keeps a parallel set of header-layout fields for each grid, the group and category on
    /// screen, and the list of groups that still need selections. The group object receives each
    /// click through SelectCell and is persisted by SaveGroup, while the grids are rebuilt from the
    /// group and category by RefreshGrids.
    /// </summary>
    public class CostSelector : System.Windows.Forms.Form {
        /// <summary>
        /// Group whose selections fill the grids; assigned only in ChangeGroup. Load, the menu
        /// handlers and the Populate methods read it directly, so construction is expected to leave
        /// it set through ChangeGroup.
        /// </summary>
        private MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup _currentGroup;
        /// <summary>
        /// Category whose options and measures are listed. Null leaves both grids with only their
        /// name column, and RefreshGrids and SetCatProblems return early on null. ChangeCategory
        /// compares by reference, so assigning the same object does not rebuild.
        /// </summary>
        private MELTEBEX.BEopt.ObjLibCS.Category _currentCategory;
        /// <summary>
        /// Spanning-header text for the options grid, one entry per data column: entry i-1 belongs
        /// to column i, and every dataset column of one property type repeats that type's "name,
        /// newline, [units]" string. Rebuilt by InitializeGrid whenever the columns are rebuilt.
        /// </summary>
        private string[] _optionGridPropTypeLevelHeaders;
        /// <summary>
        /// Cached header metrics for the options grid, filled by CalcHeaderHeight. Zero in any of
        /// the four makes the next Paint recompute all of them, which is how RefreshGrids and
        /// ColumnWidthChanged ask for a re-measure.
        /// </summary>
        private int _optRowsNeededForDatasetLevel;
        private int _optRowsNeededForPropTypeLevel;
        private int _optDatasetLevelHeight;
        private int _optPropTypeLevelHeight;
        /// <summary>
        /// Sum of every column width including the name column, written by CalcHeaderHeight; Paint
        /// uses it to end the line under the top header band at the last column when the columns
        /// are narrower than the grid.
        /// </summary>
        private int OptTotalColumnWidth;
        
        /// <summary>
        /// Measure-grid counterparts of the option-grid header fields above, with the same
        /// zero-means-recompute rule, filled through the same CalcHeaderHeight call from the
        /// measures Paint handler.
        /// </summary>
        private string[] _measureGridPropTypeLevelHeaders;
        private int _measRowsNeededForDatasetLevel;
        private int _measRowsNeededForPropTypeLevel;
        private int _measDatasetLevelHeight;
        private int _measPropTypeLevelHeight;
        private int MeasureTotalColumnWidth;

        /// <summary>
        /// Set by SaveGroup when the user answers Cancel to its prompt. Load and FormClosing test
        /// it right after SaveGroup returns false and clear it before aborting; FormClosing also
        /// tests it first, so a value left true would abort the next close.
        /// </summary>
        private bool CancelFlag;
        /// <summary>
        /// Groups that must be completed before Save As, Load or closing are allowed. Seeded from
        /// the constructor's name list and kept current by SaveGroup, which adds or removes the
        /// saved group according to UsedInCaseAndHasMissingSelections.
        /// </summary>
        private System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup> _groupsWithMissingSelections;
        /// <summary>
        /// When true, FormClosing skips zipping the project file even when NeedToZip is set.
        /// </summary>
        private bool _openedFromOptionManager;

        /// <summary>
        /// Component container holding the binding source; released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ComboBox cbCategories;
        private System.Windows.Forms.Label lblCategory;
        private System.Windows.Forms.BindingSource bsCategories;
        private System.Windows.Forms.TabControl tcCosts;
        private System.Windows.Forms.TabPage tpMaterialCost;
        private System.Windows.Forms.TabPage tpLaborCost;
        private System.Windows.Forms.DataGridView dgvOptSelEcoProps;
        private System.Windows.Forms.DataGridView dgvMeasSelEcoProps;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem saveAsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem closeCostSelectorToolStripMenuItem;
        private System.Windows.Forms.Label lblLegend;
        private System.Windows.Forms.TextBox txtSelCost;
        private System.Windows.Forms.TextBox txtUnSelCost;
        private System.Windows.Forms.TextBox txtUnSelLife;
        private System.Windows.Forms.TextBox txtSelLife;
        private System.Windows.Forms.TextBox txtBanner;
        private System.Windows.Forms.ToolStripMenuItem toolsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem settingsToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn Measure;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.DataGridViewTextBoxColumn Option;
        
        #region Cost Selector Event Handlers

        /// <summary>
        /// grp is the group shown first, null meaning the first group in the project; CategoryName
        /// picks the first category matched case-insensitively; groupsWithMissingSelections lists
        /// names of groups that must be completed before closing. Any exception is shown and
        /// swallowed, leaving the form constructed.
        /// </summary>
        public CostSelector(MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup grp, string CategoryName, System.Collections.Generic.IList<string> groupsWithMissingSelections, bool OpenedFromOptionManager) {
            this.InitializeComponent();
            
            try {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // If the lock cannot be taken the form closes itself and returns before any group,
                // snapshot or binding is set up, so none of the later steps run.
                if ((MELTEBEX.BEopt.BEoptCommon.DBManagement.LockLibrary() == false)) {
                    System.Windows.Forms.MessageBox.Show("The Library is currently locked for editing by another user.", "Library Unavailable for Editing");
                    this.Close();
                    return;
                }
                
                this._openedFromOptionManager = OpenedFromOptionManager;

                // A true result marks the project for zipping on close, the same flag SaveGroup
                // raises on every save.
                if (MELTEBEX.BEopt.ObjLibCS.BEoptProject.AutoSelectMissingSelections("", "")) {
                    this.NeedToZip = true;
                }

                // Pairs every project group with every listed name and keeps the pairs whose names
                // are equal, so the result holds the project's own group objects in project order;
                // names with no group are dropped and a name listed twice adds its group twice.
                // Example: groups A, B, C with names ["C", "A", "X"] give [A, C].
                this._groupsWithMissingSelections = MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.SelectMany((MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g) => groupsWithMissingSelections, (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g, string gn) => new {
                    g = g, 
                    gn = gn}).Where(b => (b.g.Name == b.gn)).Select(b => b.g).ToList<MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup>();

                // Paired with UnloadLibraryOnlyData in FormClosing, which is reached only when the
                // form really closes with every listed group complete.
                MELTEBEX.BEopt.ObjLibCS.BEoptProject.LoadLibraryOnlyData();
                
                // The snapshots let FormClosing roll every group back with
                // RestoreOriginalSelections when changes are discarded; they are taken before
                // ChangeGroup so they reflect the state on entry.
                foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                    g.SaveOriginalSelections();
                }

                // SuppressCategoryRefresh is true here because the category list is not bound yet;
                // the category is chosen below instead of ChangeGroup jumping to a missing one.
                if ((grp == null)) {
                    this.ChangeGroup(MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.Select(g => g).FirstOrDefault(), true);
                }
                else {
                    this.ChangeGroup(grp, true);
                }
              
                // The handler is detached while binding, because assigning DataSource can move
                // SelectedIndex and would call ChangeCategory before DisplayMember and ValueMember
                // are set.
                this.cbCategories.SelectedIndexChanged -= new System.EventHandler(this.cbCategories_SelectedIndexChanged);
                this.bsCategories.DataSource = MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories;
                this.bsCategories.ResetBindings(false);
                this.cbCategories.DataSource = this.bsCategories;
                this.cbCategories.DisplayMember = "FullName";
                this.cbCategories.ValueMember = "ID";
                this.cbCategories.SelectedIndexChanged += new System.EventHandler(this.cbCategories_SelectedIndexChanged);

                // When the wanted category is already the selected item, setting SelectedIndex to
                // the same value would raise no change event, so ChangeCategory is called
                // directly; otherwise changing SelectedIndex reaches ChangeCategory through the
                // handler. Only the first case-insensitive name match is used.
                if ((string.IsNullOrEmpty(CategoryName) == false)) {
                    for (int i = 0; (i 
                                <= (MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories.Count - 1)); i++) {
                        if ((MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[i].Name.ToUpper() == CategoryName.ToUpper())) {
                            if ((((MELTEBEX.BEopt.ObjLibCS.Category)(this.cbCategories.SelectedItem)).ID == MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[i].ID)) {
                                this.ChangeCategory(MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[i]);
                            }
                            else {
                                this.cbCategories.SelectedIndex = i;
                            }
                            break;
                        }
                    }
                }
                else if (((MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories.Count > 0) 
                            && (this._categoryIDsWithMissingSelections.Count == 0))) {
                    // Without a name, the first category is loaded only when the group has no
                    // category with missing selections; otherwise no category is loaded here and
                    // the Load handler moves to the first one that needs selections.
                    if ((((MELTEBEX.BEopt.ObjLibCS.Category)(this.cbCategories.SelectedItem)).ID == MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[0].ID)) {
                        this.ChangeCategory(MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[0]);
                    }
                    else {
                        this.cbCategories.SelectedIndex = 0;
                    }
                }

                // An empty category list leaves SelectedIndex at -1. ChangeCategory(null) does
                // nothing when no category has been loaded yet, since ChangeGroup's RefreshGrids
                // already cleared the grids.
                if ((this.cbCategories.SelectedIndex == -1)) {
                    this.ChangeCategory(null);
                }
                
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            catch (System.Exception exc) {
                // The form still exists after an exception here, possibly with only part of its
                // state set.
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Runs after construction: shows the read-only banner for groups used in a case with
        /// output, recomputes the current category's problem flags and layout, then calls
        /// GoToFirstMissingSelection(true, true). Traced through that method: with no category
        /// loaded it switches to the first category needing selections; with a loaded category that
        /// needs them it only moves to the tab and row of the first red name; with a loaded
        /// complete category it does nothing.
        /// </summary>
        private void CostSelector_Load(object sender, System.EventArgs e) {
            try {
                this.txtBanner.Visible = this._currentGroup.IsInCaseWithOutput;
                this.SetCatProblems();
                this.GoToFirstMissingSelection(true, true);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// SaveGroup with ShowMessage false saves without asking whenever the group has unsaved
        /// selections, is listed as missing, or is forced by its other rules.
        /// </summary>
        private void saveToolStripMenuItem1_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.SaveGroup(false, this._currentGroup);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Copies the current group under a new name and makes the copy current. It is refused
        /// while the current group is in _groupsWithMissingSelections, and a name already used by
        /// any group in the project list, including groups flagged as deleted, is rejected.
        /// </summary>
        private void saveAsToolStripMenuItem_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                bool NameInUse = false;
                MELTEBEX.BEopt.BEoptCommon.StringInputForm input = new MELTEBEX.BEopt.BEoptCommon.StringInputForm("Enter the name to save this cost group as:", "Save Cost Group As", string.Empty);

                // The check runs before the name dialog is shown, so an incomplete group never
                // reaches the prompt.
                if (this._groupsWithMissingSelections.Contains(this._currentGroup)) {
                    System.Windows.Forms.MessageBox.Show("The current cost group is missing selections (or has not been saved).  You need to make a selection for each for each of the items highlighted in red and save the group before you can create a new group.", "Can't Create Group", System.Windows.Forms.MessageBoxButtons.OK);
                    this.GoToFirstMissingSelection(false, false);
                    return;
                }
                
                if ((input.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)) {
                    foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                        // The comparison is exact and case-sensitive, so "Base" and "base" count
                        // as different names.
                        if ((g.Name == input.NewValue)) {
                            NameInUse = true;
                            System.Windows.Forms.MessageBox.Show("The name you chose already exists for another cost group.", "Duplicate Name", System.Windows.Forms.MessageBoxButtons.OK);
                            break;
                        }
                    }
                    
                    if ((NameInUse == false)) {
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                        // The copy becomes the current group before saving; it is marked dirty so
                        // SaveGroup takes its saving branch, and SaveGroup adds it to the
                        // project's group list when the copy reports IsNew.
                        MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup newGroup = this._currentGroup.DeepCopy(input.NewValue);
                        this.ChangeGroup(newGroup, true);
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                        this._currentGroup.AreSelectionsDirty = true;
                        this.SaveGroup(false, this._currentGroup);
                    }
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Loading another group requires the current one to be complete. Names are offered for
        /// every group in the project list, and the first group whose name equals the chosen entry
        /// is loaded.
        /// </summary>
        private void loadToolStripMenuItem_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                System.Collections.Generic.IList<string> groupNames = new System.Collections.Generic.List<string>();

                if (this._groupsWithMissingSelections.Contains(this._currentGroup)) {
                    System.Windows.Forms.MessageBox.Show("The current cost group is missing selections (or has not been saved).  You need to make a selection for each for each of the items highlighted in red and save the group before you can load another group.", "Can't Load Group", System.Windows.Forms.MessageBoxButtons.OK);
                    this.GoToFirstMissingSelection(false, false);
                    return;
                }
                
                foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                    groupNames.Add(g.Name);
                }

                MELTEBEX.BEopt.BEoptCommon.ListSelectionForm input = new MELTEBEX.BEopt.BEoptCommon.ListSelectionForm("Select a Group to Load:", "Load Cost Group", groupNames, new System.Collections.Generic.List<string>(), true, null);
                
                if ((input.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)) {
                    // SaveGroup asks about unsaved changes; only a Cancel answer, seen as false
                    // plus CancelFlag, stops the load, while No lets it continue without saving.
                    if ((this.SaveGroup(true, this._currentGroup) == false) && this.CancelFlag) {
                        this.CancelFlag = false;
                        return;
                    }
                    
                    foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                        if ((g.Name == input.SelectedItems[0])) {
                            // SuppressCategoryRefresh defaults to false here, so a loaded group
                            // with missing selections jumps straight to its first incomplete
                            // category and row.
                            this.ChangeGroup(g);
                            break;
                        }
                    }
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Deletion is refused for a group used in a case with output and when the project list has
        /// one entry or fewer; that count includes groups already flagged as deleted. The
        /// confirmation box defaults to No.
        /// </summary>
        private void deleteToolStripMenuItem_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                // Both values are captured before IsDeleted is set, so they describe the group as
                // it was before deletion.
                bool DefaultIsDeleted = (MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID == this._currentGroup.ID);
                // Cases are gathered up front so they can be repointed once the default group may
                // have changed.
                System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.BEoptCase> cases = MELTEBEX.BEopt.ObjLibCS.BEoptProject.Cases.Where(c => (c.EconomicPropertySelectionGroup.ID == this._currentGroup.ID)).ToList();
                
                if (this._currentGroup.IsInCaseWithOutput) {
                    System.Windows.Forms.MessageBox.Show("You can't delete cost groups that are used in a case with output.", "Can't Delete Group", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
                
                if ((MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.Count <= 1)) {
                    System.Windows.Forms.MessageBox.Show("You can\'t delete the last cost group.  Add another cost group and then you can delete this one.", "Can\'t Delete Group", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
                
                System.Windows.Forms.DialogResult answer = System.Windows.Forms.MessageBox.Show("Are you sure you want to delete this cost group?", "Confirm Deletion", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button2);
                if ((answer != System.Windows.Forms.DialogResult.Yes)) {
                    return;
                }
                
                // IsDeleted is set before SetDefaultGroup runs because that dialog lists only
                // non-deleted groups, which keeps this group out of the choices.
                this._currentGroup.IsDeleted = true;

                if ((DefaultIsDeleted == true)) {
                    System.Windows.Forms.MessageBox.Show("This was the default cost group for new projects.  You will need to select a new default cost group now.", "Missing Default Group", System.Windows.Forms.MessageBoxButtons.OK);
                    this.SetDefaultGroup();
                    // If the user cancels the default-group dialog the default is still this
                    // group, so the deletion is undone and nothing else changes.
                    if ((MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID == this._currentGroup.ID)) {
                        this._currentGroup.IsDeleted = false;
                        return;
                    }
                }
                
                // Each case that pointed at this group is moved to the project's default group,
                // which by now differs from this group whenever this one had been the default.
                foreach (MELTEBEX.BEopt.ObjLibCS.BEoptCase c in cases) {
                    if ((c.EconomicPropertySelectionGroup.ID == this._currentGroup.ID)) {
                        c.EconomicPropertySelectionGroup = MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroup;
                    }
                }

                // SaveGroup treats a deleted group as needing a save even when its selections are
                // clean, so this persists the deletion; the screen then moves to the first group
                // not flagged as deleted.
                this.SaveGroup(false, this._currentGroup);
                this.ChangeGroup(MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.Where(g => (g.IsDeleted == false)).FirstOrDefault());
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        private void closeCostSelectorToolStripMenuItem_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.Close();
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Opens the same default-group chooser that deletion uses.
        /// </summary>
        private void settingsToolStripMenuItem_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.SetDefaultGroup();
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Owner-draws each category entry; index -1 arrives when there is no item to draw and is
        /// skipped. Categories listed in _categoryIDsWithMissingSelections are drawn in red in both
        /// states; while any category is listed, the selected entry uses ControlLight with window
        /// text instead of the highlight colors, so red text stays on a light background.
        /// </summary>
        private void cbCategories_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e) {
            try {
                if ((e.Index < 0)) {
                    return;
                }
                // Items are cast with as, so an entry that is not a Category draws nothing.
                MELTEBEX.BEopt.ObjLibCS.Category c = (this.cbCategories.Items[e.Index] as MELTEBEX.BEopt.ObjLibCS.Category);
                if ((c != null)) {
                    System.Drawing.Font fnt = this.cbCategories.Font;
                    System.Drawing.Brush BackColor;
                    System.Drawing.Brush TextColor;
                    
                    bool _isMissingSelections = this._categoryIDsWithMissingSelections.Select(s => s.Item1).Contains(c.ID);
                    
                    if (((e.State & DrawItemState.Selected) 
                                == DrawItemState.Selected)) {
                        if ((this._categoryIDsWithMissingSelections.Count > 0)) {
                            BackColor = System.Drawing.SystemBrushes.ControlLight;
                        }
                        else {
                            BackColor = System.Drawing.SystemBrushes.Highlight;
                        }
                        
                        if (_isMissingSelections) {
                            TextColor = System.Drawing.Brushes.Red;
                        }
                        else if ((this._categoryIDsWithMissingSelections.Count > 0)) {
                            TextColor = System.Drawing.SystemBrushes.WindowText;
                        }
                        else {
                            TextColor = System.Drawing.SystemBrushes.HighlightText;
                        }
                    }
                    else {
                        BackColor = System.Drawing.SystemBrushes.Window;
                        if (_isMissingSelections) {
                            TextColor = System.Drawing.Brushes.Red;
                        }
                        else {
                            TextColor = System.Drawing.SystemBrushes.WindowText;
                        }
                    }
                    
                    e.Graphics.FillRectangle(BackColor, e.Bounds);
                    e.Graphics.DrawString(c.FullName, fnt, TextColor, e.Bounds);
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Owner-draws the two tabs. The flag stored for the current category picks which tab text
        /// turns red: 3 marks both tabs, 1 only "Material Cost" and 2 only "Labor Cost", matching
        /// FLAG_OPTIONS and FLAG_MEASURES in SetCatProblems. Tabs are matched by their Text, so
        /// renaming a tab page stops its flag from coloring it.
        /// </summary>
        private void tcCosts_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e) {
            try {
                System.Drawing.Color TextColor = System.Drawing.SystemColors.WindowText;
                System.Drawing.StringFormat sf = new System.Drawing.StringFormat();
                System.Windows.Forms.TabPage tP = this.tcCosts.TabPages[e.Index];
                System.Drawing.Rectangle r = this.tcCosts.GetTabRect(e.Index);

                sf.Alignment = System.Drawing.StringAlignment.Center;
                sf.LineAlignment = System.Drawing.StringAlignment.Center;	

                MELTEBEX.BEopt.ObjLibCS.Category selectedCategory = (this.cbCategories.SelectedItem as MELTEBEX.BEopt.ObjLibCS.Category);
                if ((selectedCategory != null)) {
                    // Only the first entry for the category is used, since the loop breaks after
                    // it.
                    foreach (System.Tuple<Int32, Int32> IDPair in this._categoryIDsWithMissingSelections) {
                        if ((IDPair.Item1 == selectedCategory.ID)) {
                            if (((IDPair.Item2 == 3) 
                                        || ((IDPair.Item2 == 1) 
                                            && (this.tcCosts.TabPages[e.Index].Text == "Material Cost")))
                                        || ((IDPair.Item2 == 2) 
                                            && (this.tcCosts.TabPages[e.Index].Text == "Labor Cost"))) {
                                TextColor = System.Drawing.Color.Red;
                            }
                            else {
                                TextColor = System.Drawing.SystemColors.WindowText;
                            }
                            break;
                        }
                    }
                }

                // Colors of the background of the tab.
                System.Drawing.Brush BackColor;
                // The selected tab is drawn on a lighter background than the others.
                if (((e.State & System.Windows.Forms.DrawItemState.Selected) 
                            == System.Windows.Forms.DrawItemState.Selected)) {
                    BackColor = System.Drawing.SystemBrushes.ControlLightLight;
                }
                else {
                    BackColor = System.Drawing.SystemBrushes.Control;
                }
                
                e.Graphics.FillRectangle(BackColor, e.Bounds);	
                // The text is offset 1 pixel down whenever State is not exactly Selected, compared
                // as a whole value rather than as a flag test.
                int adj = ((e.State == System.Windows.Forms.DrawItemState.Selected) ? 0 : 1);
                r.Offset(1, adj);
                System.Windows.Forms.TextRenderer.DrawText(e.Graphics, this.tcCosts.TabPages[e.Index].Text, e.Font, r, TextColor);
                
                // An orange bar 2 pixels thick, 3 pixels below the top edge, marks the selected
                // tab.
                if (((e.State & System.Windows.Forms.DrawItemState.Selected) 
                            == System.Windows.Forms.DrawItemState.Selected)) {
                    e.Graphics.DrawLine(new System.Drawing.Pen(System.Drawing.Color.Orange, 2), e.Bounds.X, (e.Bounds.Y + 3), (e.Bounds.X 
                                    + e.Bounds.Width), (e.Bounds.Y + 3));
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// ChangeCategory ignores a category that is already current, so a redundant index change
        /// costs no rebuild.
        /// </summary>
        private void cbCategories_SelectedIndexChanged(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if ((this.cbCategories.SelectedIndex == -1)) {
                    this.ChangeCategory(null);
                }
                else {
                    this.ChangeCategory((MELTEBEX.BEopt.ObjLibCS.Category)(this.cbCategories.SelectedItem));
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        private void btnClose_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.Close();
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// The help file path is the application startup folder joined with the configured file
        /// name, and the topic is opened by a fixed ID.
        /// </summary>
        private void btnHelp_Click(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                string helpFile = System.IO.Path.Combine(MELTEBEX.BEopt.BEoptCommon.ApplicationInfo.StartupPath, MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.HelpFile);
                System.Windows.Forms.Help.ShowHelp(this, helpFile, System.Windows.Forms.HelpNavigator.TopicId, "18");
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        #region dgvOptSelEcoProps Event Handlers
        
        /// <summary>
        /// Clicking a data cell selects that dataset for the row's property type; clicking a column
        /// header (RowIndex -1) does the same for every row with a value in that column. Clicks on
        /// the name column or row-header side (ColumnIndex below 1), or with no group or category
        /// loaded, are ignored. Blank cells are skipped because the option has no property for that
        /// dataset.
        /// </summary>
        private void dgvOptSelEcoProps_CellMouseDown(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if (((this._currentCategory == null) 
                            || ((this._currentGroup == null) 
                            || (e.ColumnIndex < 1)))) {
                    return;
                }
                
                bool UsedInCaseWithOutput = false;

                // Header clicks arrive with RowIndex -1 and take the column-wide branch below.
                if ((e.RowIndex > -1)) {
                    System.Windows.Forms.DataGridViewCell c = this.dgvOptSelEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex];

                    if (((c.Value != null) 
                                && (string.IsNullOrEmpty(c.Value.ToString()) == false))) {
                        string TypeID = this.GetEcoPropTypeIDFromColumnName(c.OwningColumn.Name);
                        // The option is found by comparing its Name with the text in column 0, so
                        // two options sharing a name both resolve to the first.
                        MELTEBEX.BEopt.ObjLibCS.Option opt = this._currentCategory.Options.Where(o => (o.Name == this.dgvOptSelEcoProps.Rows[e.RowIndex].Cells[0].Value.ToString())).FirstOrDefault();

                        // An option is locked when the group is in a case with output and the
                        // option itself is used in one; locked rows are left untouched and their
                        // cells already show gray text.
                        UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput && opt.UsedInCaseWithOutput);
                        
                        if ((UsedInCaseWithOutput == false)) {
                            this.SelectCell(c, TypeID, opt.EconProperties, UsedInCaseWithOutput);
                        }
                    }
                }
                else {
                    // Each row is handled on its own; blank and locked rows in the column are
                    // skipped, so a header click selects the column only for rows that can take
                    // it.
                    foreach (System.Windows.Forms.DataGridViewRow r in this.dgvOptSelEcoProps.Rows) {
                        System.Windows.Forms.DataGridViewCell c = r.Cells[e.ColumnIndex];
                        
                        if (((c.Value != null) 
                                    && (string.IsNullOrEmpty(c.Value.ToString()) == false))) {
                            string TypeID = this.GetEcoPropTypeIDFromColumnName(c.OwningColumn.Name);
                            MELTEBEX.BEopt.ObjLibCS.Option opt = this._currentCategory.Options.Where(o => (o.Name == r.Cells[0].Value.ToString())).FirstOrDefault();

                            UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput && opt.UsedInCaseWithOutput);
                            
                            if ((UsedInCaseWithOutput == false)) {
                                this.SelectCell(c, TypeID, opt.EconProperties, UsedInCaseWithOutput);
                            }
                        }
                    }
                }
            
                // Recomputes the current category's entry in _categoryIDsWithMissingSelections
                // from the red name cells that SelectCell's FlagProblems call just updated, then
                // repaints tabs and list.
                this.SetCatProblems();
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Header cells are painted only in the lower band: Y starts 2 pixels under the
        /// property-type band and the height is the dataset band height, leaving the top band for
        /// the Paint handler. Handled stops the grid drawing the cell again at its default size.
        /// This also covers the name column's header, which Paint redraws over the full header
        /// height.
        /// </summary>
        private void dgvOptSelEcoProps_CellPainting(object sender, System.Windows.Forms.DataGridViewCellPaintingEventArgs e) {
            // Suppress the default calculated y,height values for the cell being painted.
            // We'll backup and draw it in dgvOptSelEcoProps_Paint since we know (fairly) we're only doing this once.
            try {
                if ((e.RowIndex == -1) 
                            && (e.ColumnIndex > -1)) {
                    // The height-changed handler, which calls GoToFirstMissingSelection, is
                    // detached while the cell is painted.
                    this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                    System.Drawing.Rectangle adjustedBounds = e.CellBounds;
                    adjustedBounds.Y = (this._optPropTypeLevelHeight + 2);
                    adjustedBounds.Height = this._optDatasetLevelHeight;
                    e.PaintBackground(adjustedBounds, false);
                    e.PaintContent(adjustedBounds);
                    e.Handled = true;
                    this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Draws the spanning property-type headers over each run of adjacent columns with the same
        /// type ID, then redraws the name column header. Metrics are recomputed first whenever a
        /// cached value is zero, which also resets ColumnHeadersHeight.
        /// </summary>
        private void dgvOptSelEcoProps_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
            /* Have to draw the parent column headers ourselves since everything's custom have to do it for the columns that
             * read null.  We're hooking into the dataset (bottom) level gridColumnHeaders for browsing convenience. 
             * Don't think we could really tell a difference by catching it at the parent?  The only upside I can think of to
             * hooking in here is that we know were going to be dealing with a couple of columns per tab so we can roughly anticipate
             * and work out the regular sizing stuff (heights,widths,etc.) ahead of time without memory consumption. */
            try {
                System.Int32 TotalWidth = 0;
                System.Int32 TotalCellWidth = 0;
                System.String PrevTypeID = string.Empty;
                System.String CurrTypeID = string.Empty;
                System.Drawing.Rectangle rrr;
                System.Drawing.StringFormat sf = new System.Drawing.StringFormat();
                System.Windows.Forms.DataGridViewCellStyle ColHdrStyle = this.dgvOptSelEcoProps.ColumnHeadersDefaultCellStyle;
                System.Drawing.SolidBrush ColHdrBackBrush = new System.Drawing.SolidBrush(ColHdrStyle.BackColor);
                System.Drawing.SolidBrush ColHdrForeBrush = new System.Drawing.SolidBrush(ColHdrStyle.ForeColor);
                System.Drawing.Pen ColHdrPen = new System.Drawing.Pen(ColHdrStyle.ForeColor, 1);
                sf.Alignment = System.Drawing.StringAlignment.Center;
                sf.LineAlignment = System.Drawing.StringAlignment.Center;
                sf.Trimming = System.Drawing.StringTrimming.Character;
                
                if (((this._optRowsNeededForDatasetLevel == 0) 
                            || ((this._optRowsNeededForPropTypeLevel == 0) 
                            || ((this._optDatasetLevelHeight == 0) 
                            || (this._optPropTypeLevelHeight == 0))))) {
                    this.CalcHeaderHeight(this.dgvOptSelEcoProps, e.Graphics, ref OptTotalColumnWidth, ref this._optRowsNeededForDatasetLevel, ref this._optRowsNeededForPropTypeLevel, ref this._optDatasetLevelHeight, ref this._optPropTypeLevelHeight, ref this._optionGridPropTypeLevelHeaders, ref TotalWidth);
                }
                
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                // Column 0 is the frozen name column and is skipped; a new run begins whenever the
                // type ID differs from the previous column's.
                for (System.Int32 i = 1; (i < this.dgvOptSelEcoProps.Columns.Count); i++) {
                    CurrTypeID = this.GetEcoPropTypeIDFromColumnName(this.dgvOptSelEcoProps.Columns[i].Name);
                    if ((PrevTypeID != CurrTypeID)) {
                        PrevTypeID = CurrTypeID;
                        // For a run, TotalWidth sums full column widths while TotalCellWidth sums
                        // what is visible: the first column's displayed width, then full widths,
                        // except that while the sum is still 0 the next column's displayed width
                        // is taken. Example: three 80-pixel columns with the first showing 30
                        // pixels give TotalWidth 240 and TotalCellWidth 190.
                        rrr = this.dgvOptSelEcoProps.GetCellDisplayRectangle(i, -1, false);
                        rrr.Height = this._optPropTypeLevelHeight;
                        TotalWidth = this.dgvOptSelEcoProps.Columns[i].Width;
                        TotalCellWidth = rrr.Width;
                        for (System.Int32 x = (i + 1); (x < this.dgvOptSelEcoProps.Columns.Count); x++) {
                            if ((PrevTypeID != this.GetEcoPropTypeIDFromColumnName(this.dgvOptSelEcoProps.Columns[x].Name))) {
                                break;
                            }
                            TotalWidth = (TotalWidth + this.dgvOptSelEcoProps.Columns[x].Width);
                            TotalCellWidth = (TotalCellWidth + ((TotalCellWidth == 0)
                                            ? this.dgvOptSelEcoProps.GetCellDisplayRectangle(x, -1, false).Width
                                            : this.dgvOptSelEcoProps.Columns[x].Width));
                        }
                        
                        // A column scrolled fully out of view returns an empty rectangle with X 0;
                        // the shift moves such a rectangle to just right of the frozen name
                        // column.
                        rrr.X = (rrr.X + 1);
                        if ((rrr.X < this.dgvOptSelEcoProps.Columns[0].Width)) {
                            rrr.X = (rrr.X + this.dgvOptSelEcoProps.Columns[0].Width);
                        }
                        // Six pixels are taken off, leaving a gap before the next run's header.
                        rrr.Width = (TotalCellWidth - 6);
                        e.Graphics.FillRectangle(ColHdrBackBrush, rrr);
                        // A run whose visible part ends at or left of the name column's edge gets
                        // only the background fill and no label.
                        if (((rrr.X + rrr.Width) 
                                    > this.dgvOptSelEcoProps.Columns[0].Width)) {
                            e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle(rrr.X, rrr.Y, rrr.Width, rrr.Height));
                            // The text rectangle moves left by the hidden part and widens to the
                            // full run, so the label stays centred on the whole run while the clip
                            // limits it to the visible part. In the example above X moves by 190 −
                            // 240 + 1 = −49 and the width becomes 234.
                            rrr.X = (rrr.X + ((TotalCellWidth 
                                        - TotalWidth) 
                                        + 1));
                            rrr.Width = (TotalWidth - 6);
                            e.Graphics.FillRegion(ColHdrBackBrush, e.Graphics.Clip);
                            // Entry i-1 belongs to column i, the first column of this run; every
                            // column of a run carries the same text.
                            e.Graphics.DrawString(this._optionGridPropTypeLevelHeaders[(i - 1)], ColHdrStyle.Font, ColHdrForeBrush, rrr, sf);
                        }
                    }
                }
                
                // We've suppressed how these are built so we need to do it ourselves.
                e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle((this.dgvOptSelEcoProps.Columns[0].Width - 4), 0, (this.dgvOptSelEcoProps.Width - 1), this._optPropTypeLevelHeight));
                // The line under the top band runs from the name column's right edge to the
                // smaller of the total column width and the grid's width minus 1.
                e.Graphics.DrawLine(ColHdrPen, new System.Drawing.Point(this.dgvOptSelEcoProps.Columns[0].Width, this._optPropTypeLevelHeight), new System.Drawing.Point(((this.OptTotalColumnWidth 
                                    < (this.dgvOptSelEcoProps.Width - 1)) 
                                    ? this.OptTotalColumnWidth 
                                    : (this.dgvOptSelEcoProps.Width - 1)), this._optPropTypeLevelHeight));
                sf.LineAlignment = System.Drawing.StringAlignment.Far;
                // The name column header spans both bands, and its text is bottom-aligned by the
                // Far line alignment set just above.
                e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle(0, 0, (this.dgvOptSelEcoProps.Columns[0].Width - 4), this.dgvOptSelEcoProps.ColumnHeadersHeight));
                System.Drawing.Rectangle rTL = this.dgvOptSelEcoProps.GetCellDisplayRectangle(0, -1, true);
                rTL.Height = this.dgvOptSelEcoProps.ColumnHeadersHeight;
                rTL.Width = this.dgvOptSelEcoProps.Columns[0].Width;
                e.Graphics.FillRectangle(ColHdrBackBrush, rTL);
                e.Graphics.DrawString(this.dgvOptSelEcoProps.Columns[0].HeaderText, ColHdrStyle.Font, ColHdrForeBrush, rTL, sf);
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Horizontal scrolling moves the runs, so only the top band right of the frozen name
        /// column is invalidated for Paint to redraw the spanning headers.
        /// </summary>
        private void dgvOptSelEcoProps_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e) {
            /* Attempting to see if we can redraw these in the visible area. */
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if ((e.ScrollOrientation == System.Windows.Forms.ScrollOrientation.HorizontalScroll)) {
                    this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                    System.Drawing.Rectangle rrr = this.dgvOptSelEcoProps.DisplayRectangle;
                    rrr.Height = this._optPropTypeLevelHeight;
                    rrr.X = this.dgvOptSelEcoProps.Columns[0].Width;
                    rrr.Width = (this.dgvOptSelEcoProps.Width - 1
                                - this.dgvOptSelEcoProps.Columns[0].Width);
                    this.dgvOptSelEcoProps.Invalidate(rrr);
                    this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// A column width change can change how many lines the headers wrap to, so all four cached
        /// metrics are zeroed and the area right of the name column is invalidated for Paint to
        /// re-measure.
        /// </summary>
        private void dgvOptSelEcoProps_ColumnWidthChanged(object sender, System.Windows.Forms.DataGridViewColumnEventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                this._optRowsNeededForDatasetLevel = 0;
                this._optRowsNeededForPropTypeLevel = 0;
                this._optDatasetLevelHeight = 0;
                this._optPropTypeLevelHeight = 0;
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                System.Drawing.Rectangle rrr = this.dgvOptSelEcoProps.DisplayRectangle;
                rrr.X = this.dgvOptSelEcoProps.Columns[0].Width;
                rrr.Width = (this.dgvOptSelEcoProps.Width - 1 
                            - this.dgvOptSelEcoProps.Columns[0].Width);
                this.dgvOptSelEcoProps.Invalidate(rrr);
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// A header height change re-aims the view at a missing selection while keeping the current
        /// category; the handler detaches itself first so a height change caused by that jump does
        /// not re-enter it.
        /// </summary>
        private void dgvOptSelEcoProps_ColumnHeadersHeightChanged(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
                this.GoToFirstMissingSelection(true);
                this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }
            #endregion
        #region dgvMeasSelEcoProps Event Handlers
        
        /// <summary>
        /// Same behaviour as the options grid click handler, applied to the category's measures
        /// matched by the name in column 0.
        /// </summary>
        private void dgvMeasSelEcoProps_CellMouseDown(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if (((this._currentCategory == null) 
                            || ((this._currentGroup == null) 
                            || (e.ColumnIndex < 1)))) {
                    return;
                }
                
                bool UsedInCaseWithOutput = false;

                if ((e.RowIndex > -1)) {
                    System.Windows.Forms.DataGridViewCell c = this.dgvMeasSelEcoProps.Rows[e.RowIndex].Cells[e.ColumnIndex];

                    if (((c.Value != null) 
                                && (string.IsNullOrEmpty(c.Value.ToString()) == false))) {
                        string TypeID = this.GetEcoPropTypeIDFromColumnName(c.OwningColumn.Name);
                        MELTEBEX.BEopt.ObjLibCS.Measure m = this._currentCategory.Measures.Where(o => (o.Name == this.dgvMeasSelEcoProps.Rows[e.RowIndex].Cells[0].Value.ToString())).FirstOrDefault();

                        UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput && m.UsedInCaseWithOutput);
                        
                        if ((UsedInCaseWithOutput == false)) {
                            this.SelectCell(c, TypeID, m.EconProperties, UsedInCaseWithOutput);
                        }
                    }
                }
                else {
                    foreach (System.Windows.Forms.DataGridViewRow r in this.dgvMeasSelEcoProps.Rows) {
                        System.Windows.Forms.DataGridViewCell c = r.Cells[e.ColumnIndex];
                        
                        if (((c.Value != null) 
                                    && (string.IsNullOrEmpty(c.Value.ToString()) == false))) {
                            string TypeID = this.GetEcoPropTypeIDFromColumnName(c.OwningColumn.Name);
                            MELTEBEX.BEopt.ObjLibCS.Measure m = this._currentCategory.Measures.Where(o => (o.Name == r.Cells[0].Value.ToString())).FirstOrDefault();

                            UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput && m.UsedInCaseWithOutput);
                            
                            if ((UsedInCaseWithOutput == false)) {
                                this.SelectCell(c, TypeID, m.EconProperties, UsedInCaseWithOutput);
                            }
                        }
                    }
                }
            
                this.SetCatProblems();
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Mirrors the options grid's header-cell painting with the measure-grid metrics; here the
        /// background is painted with the selection-background argument set to true.
        /// </summary>
        private void dgvMeasSelEcoProps_CellPainting(object sender, System.Windows.Forms.DataGridViewCellPaintingEventArgs e) {
            // Suppress the default calculated y,height values for the cell being painted.
            // We'll backup and draw it in dgvMeasSelEcoProps_Paint since we know (fairly) we're only doing this once.
            try {
                if ((e.RowIndex == -1) 
                            && (e.ColumnIndex > -1)) {
                    this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                    System.Drawing.Rectangle adjustedBounds = e.CellBounds;
                    adjustedBounds.Y = (this._measPropTypeLevelHeight + 2);
                    adjustedBounds.Height = this._measDatasetLevelHeight;
                    e.PaintBackground(adjustedBounds, true);
                    e.PaintContent(adjustedBounds);
                    e.Handled = true;
                    this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Mirrors the options grid's Paint handler, drawing spanning headers from
        /// _measureGridPropTypeLevelHeaders and measuring through the measure-grid fields.
        /// </summary>
        private void dgvMeasSelEcoProps_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
            /* Have to draw the parent column headers ourselves since everything's custom have to do it for the columns that
             * read null.  We're hooking into the dataset (bottom) level gridColumnHeaders for browsing convenience. 
             * Don't think we could really tell a difference by catching it at the parent?  The only upside I can think of to
             * hooking in here is that we know were going to be dealing with a couple of columns per tab so we can roughly anticipate
             * and work out the regular sizing stuff (heights,widths,etc.) ahead of time without memory consumption. */
            try {
                System.Int32 TotalWidth = 0;
                System.Int32 TotalCellWidth = 0;
                System.String PrevTypeID = string.Empty;
                System.String CurrTypeID = string.Empty;
                System.Drawing.Rectangle rrr;
                System.Drawing.StringFormat sf = new System.Drawing.StringFormat();
                System.Windows.Forms.DataGridViewCellStyle ColHdrStyle = this.dgvMeasSelEcoProps.ColumnHeadersDefaultCellStyle;
                System.Drawing.SolidBrush ColHdrBackBrush = new System.Drawing.SolidBrush(ColHdrStyle.BackColor);
                System.Drawing.SolidBrush ColHdrForeBrush = new System.Drawing.SolidBrush(ColHdrStyle.ForeColor);
                System.Drawing.Pen ColHdrPen = new System.Drawing.Pen(ColHdrStyle.ForeColor, 1);
                sf.Alignment = System.Drawing.StringAlignment.Center;
                sf.LineAlignment = System.Drawing.StringAlignment.Center;
                sf.Trimming = System.Drawing.StringTrimming.Character;
                
                if (((this._measRowsNeededForDatasetLevel == 0) 
                            || ((this._measRowsNeededForPropTypeLevel == 0) 
                            || ((this._measDatasetLevelHeight == 0) 
                            || (this._measPropTypeLevelHeight == 0))))) {
                    this.CalcHeaderHeight(this.dgvMeasSelEcoProps, e.Graphics, ref MeasureTotalColumnWidth, ref this._measRowsNeededForDatasetLevel, ref this._measRowsNeededForPropTypeLevel, ref this._measDatasetLevelHeight, ref this._measPropTypeLevelHeight, ref this._measureGridPropTypeLevelHeaders, ref TotalWidth);
                }

                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                for (System.Int32 i = 1; (i < this.dgvMeasSelEcoProps.Columns.Count); i++) {
                    CurrTypeID = this.GetEcoPropTypeIDFromColumnName(this.dgvMeasSelEcoProps.Columns[i].Name);
                    if ((PrevTypeID != CurrTypeID)) {
                        PrevTypeID = CurrTypeID;
                        rrr = this.dgvMeasSelEcoProps.GetCellDisplayRectangle(i, -1, false);
                        rrr.Height = this._measPropTypeLevelHeight;
                        TotalWidth = this.dgvMeasSelEcoProps.Columns[i].Width;
                        TotalCellWidth = rrr.Width;
                        for (System.Int32 x = (i + 1); (x < this.dgvMeasSelEcoProps.Columns.Count); x++) {
                            if ((PrevTypeID != this.GetEcoPropTypeIDFromColumnName(this.dgvMeasSelEcoProps.Columns[x].Name))) {
                                break;
                            }
                            TotalWidth = (TotalWidth + this.dgvMeasSelEcoProps.Columns[x].Width);
                            TotalCellWidth = (TotalCellWidth + ((TotalCellWidth == 0)
                                            ? this.dgvMeasSelEcoProps.GetCellDisplayRectangle(x, -1, false).Width
                                            : this.dgvMeasSelEcoProps.Columns[x].Width));
                        }
                        
                        rrr.X = (rrr.X + 1);
                        if ((rrr.X < this.dgvMeasSelEcoProps.Columns[0].Width)) {
                            rrr.X = (rrr.X + this.dgvMeasSelEcoProps.Columns[0].Width);
                        }
                        rrr.Width = (TotalCellWidth - 6);
                        e.Graphics.FillRectangle(ColHdrBackBrush, rrr);
                        if (((rrr.X + rrr.Width) 
                                    > this.dgvMeasSelEcoProps.Columns[0].Width)) {
                            e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle(rrr.X, rrr.Y, rrr.Width, rrr.Height));
                            rrr.X = (rrr.X + ((TotalCellWidth 
                                        - TotalWidth) 
                                        + 1));
                            rrr.Width = (TotalWidth - 6);
                            e.Graphics.FillRegion(ColHdrBackBrush, e.Graphics.Clip);
                            e.Graphics.DrawString(this._measureGridPropTypeLevelHeaders[(i - 1)], ColHdrStyle.Font, ColHdrForeBrush, rrr, sf);
                        }
                    }
                }
                
                // We've suppressed how these are built so we need to do it ourselves.
                e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle((this.dgvMeasSelEcoProps.Columns[0].Width - 4), 0, (this.dgvMeasSelEcoProps.Width - 1), this._measPropTypeLevelHeight));
                e.Graphics.DrawLine(ColHdrPen, new System.Drawing.Point(this.dgvMeasSelEcoProps.Columns[0].Width, this._measPropTypeLevelHeight), new System.Drawing.Point(((this.MeasureTotalColumnWidth 
                                    < (this.dgvMeasSelEcoProps.Width - 1)) 
                                    ? this.MeasureTotalColumnWidth 
                                    : (this.dgvMeasSelEcoProps.Width - 1)), this._measPropTypeLevelHeight));
                sf.LineAlignment = System.Drawing.StringAlignment.Far;
                e.Graphics.Clip = new System.Drawing.Region(new System.Drawing.Rectangle(0, 0, (this.dgvMeasSelEcoProps.Columns[0].Width - 4), this.dgvMeasSelEcoProps.ColumnHeadersHeight));
                System.Drawing.Rectangle rTL = this.dgvMeasSelEcoProps.GetCellDisplayRectangle(0, -1, true);
                rTL.Height = this.dgvMeasSelEcoProps.ColumnHeadersHeight;
                rTL.Width = this.dgvMeasSelEcoProps.Columns[0].Width;
                e.Graphics.FillRectangle(ColHdrBackBrush, rTL);
                e.Graphics.DrawString(this.dgvMeasSelEcoProps.Columns[0].HeaderText, ColHdrStyle.Font, ColHdrForeBrush, rTL, sf);
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Invalidates the top header band right of the name column on horizontal scrolls so the
        /// measure grid's spanning headers are redrawn.
        /// </summary>
        private void dgvMeasSelEcoProps_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e) {
            /* Attempting to see if we can redraw these in the visible area. */
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                if ((e.ScrollOrientation == System.Windows.Forms.ScrollOrientation.HorizontalScroll)) {
                    this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                    System.Drawing.Rectangle rrr = this.dgvMeasSelEcoProps.DisplayRectangle;
                    rrr.Height = this._measPropTypeLevelHeight;
                    rrr.X = this.dgvMeasSelEcoProps.Columns[0].Width;
                    rrr.Width = (this.dgvMeasSelEcoProps.Width - 1
                                - this.dgvMeasSelEcoProps.Columns[0].Width);
                    this.dgvMeasSelEcoProps.Invalidate(rrr);
                    this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                }
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Zeros the measure grid's cached header metrics so the next Paint re-measures them, then
        /// invalidates the area right of the name column.
        /// </summary>
        private void dgvMeasSelEcoProps_ColumnWidthChanged(object sender, System.Windows.Forms.DataGridViewColumnEventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                this._measRowsNeededForDatasetLevel = 0;
                this._measRowsNeededForPropTypeLevel = 0;
                this._measDatasetLevelHeight = 0;
                this._measPropTypeLevelHeight = 0;
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                System.Drawing.Rectangle rrr = this.dgvMeasSelEcoProps.DisplayRectangle;
                rrr.X = this.dgvMeasSelEcoProps.Columns[0].Width;
                rrr.Width = (this.dgvMeasSelEcoProps.Width - 1 
                            - this.dgvMeasSelEcoProps.Columns[0].Width);
                this.dgvMeasSelEcoProps.Invalidate(rrr);
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Same self-detaching jump to the first missing selection as the options grid handler.
        /// </summary>
        private void dgvMeasSelEcoProps_ColumnHeadersHeightChanged(object sender, System.EventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                this.GoToFirstMissingSelection(true);
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        /// <summary>
        /// Only the measures grid reacts to resizing: its name column is fitted to content and then
        /// capped by SetMeasureNameColumnWidth.
        /// </summary>
        private void dgvMeasSelEcoProps_Resize(object sender, System.EventArgs e) {
            try {
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
                this.dgvMeasSelEcoProps.AutoResizeColumn(0);
                this.SetMeasureNameColumnWidth();
                this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }
            #endregion

        /// <summary>
        /// A pending CancelFlag or a Cancel answer to SaveGroup keeps the form open; a false result
        /// without cancel rolls every group, not only the current one, back to its snapshot from
        /// construction. The form then stays open while any group is still listed as missing
        /// selections. Only past that point is library data unloaded, the lock released, the
        /// project zipped if needed and the snapshots retaken.
        /// </summary>
        private void CostSelector_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e) {
            try {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                // After a fatal error the handler returns at once without saving, unloading or
                // unlocking.
                if (ApplicationInfo.FatalErrorOccurred) {
                    return;
                }

                // Disabling and refreshing shows the form as busy before SaveGroup's prompt and
                // the slower steps.
                this.Enabled = false;
                this.Refresh();
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                
                if (this.CancelFlag) {
                    this.CancelFlag = false;
                    e.Cancel = true;
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    this.Enabled = true;
                    return;
                }

                // False without CancelFlag means nothing was saved, whether the user answered No
                // or nothing needed saving.
                if ((this.SaveGroup(true, this._currentGroup) == false)) {
                    if (this.CancelFlag) {
                        this.CancelFlag = false;
                        e.Cancel = true;
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                        this.Enabled = true;
                        return;
                    }
                    
                    foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                        g.RestoreOriginalSelections();
                    }
                }
                
                // Closing is refused while any group is listed; the view switches to the first
                // listed group unless the current group is one of them.
                if ((this._groupsWithMissingSelections.Count > 0)) {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    System.Windows.Forms.MessageBox.Show("One or more groups are missing selections.  You need to make a selection for each of the items highlighted in red.", "Can't Close Screen", System.Windows.Forms.MessageBoxButtons.OK);
                    e.Cancel = true;
                    
                    if ((this._groupsWithMissingSelections.Contains(this._currentGroup) == false)) {
                        this.ChangeGroup(this._groupsWithMissingSelections.FirstOrDefault(), false);
                    }
                    
                    this.Enabled = true;
                    return;
                }

                this._currentCategory = null;
                MELTEBEX.BEopt.ObjLibCS.BEoptProject.UnloadLibraryOnlyData();
                MELTEBEX.BEopt.BEoptCommon.DBManagement.UnlockLibrary();
                // Zipping needs a project file name, a change recorded in NeedToZip, and a form
                // not opened from the option manager.
                if (((string.IsNullOrEmpty(MELTEBEX.BEopt.ObjLibCS.BEoptProject.saveFilename) == false)
                            && (this.NeedToZip && (this._openedFromOptionManager == false)))) {
                    MELTEBEX.BEopt.ObjLibCS.BEoptProject.ZipFiles(MELTEBEX.BEopt.ObjLibCS.BEoptProject.saveFilename, false);
                }
                
                // Every group is marked clean and re-snapshotted, so the snapshots match the state
                // that was kept.
                foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                    g.AreSelectionsDirty = false;
                    g.SaveOriginalSelections();
                }
                
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                // _isProjectDirty was captured by its field initializer before the constructor
                // body ran, so the project's dirty flag returns to its value from before the form
                // opened.
                ApplicationInfo.IsProjectDirty = this._isProjectDirty;
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
            }
            catch (System.Exception exc) {
                MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm.ShowError(exc);
            }
        }

        #endregion
        #region Cost Selector Subs and Functions

        /// <summary>
        /// Rebuilds both grids for the current category: columns first through InitializeGrid, then
        /// one detached row per option and per measure, added with one AddRange per grid. With no
        /// category only the cleared name columns remain.
        /// </summary>
        private void RefreshGrids() {
            // Clear out all the rows and cells, but keep the set of properties.
            System.Collections.Generic.IList<System.Windows.Forms.DataGridViewRow> tempRows = new System.Collections.Generic.List<System.Windows.Forms.DataGridViewRow>();
            this.InitializeGrid(this.dgvOptSelEcoProps);
            this.InitializeGrid(this.dgvMeasSelEcoProps);
            if ((this._currentCategory == null)) {
                return;
            }
            
            // Options are listed by DisplayOrder.
            foreach (MELTEBEX.BEopt.ObjLibCS.Option opt in this._currentCategory.Options.OrderBy(o => o.DisplayOrder).ToList()) {
                tempRows.Add(this.PopulateOptionGrid(this.dgvOptSelEcoProps, opt));
            }
            
            this.dgvOptSelEcoProps.Rows.AddRange(tempRows.ToArray());
            tempRows.Clear();
            
            // Measures sort on four keys: those with an empty BeforeOptionId first, then by action
            // type name (empty when there is no action), then by before-option and after-option
            // DisplayOrder, 0 when the option is absent. Example: a measure with no before option
            // precedes any measure that has one, whatever their actions.
            foreach (MELTEBEX.BEopt.ObjLibCS.Measure m in (this._currentCategory.Measures.OrderBy(ms => ((ms.BeforeOptionId == System.Guid.Empty) 
                                         ? 1 
                                         : 2)).ThenBy(ms => ((ms.Action == null) 
                                         ? string.Empty 
                                         : ms.Action.ActionType.Name)).ThenBy(ms => ((ms.BeforeOption == null) 
                                         ? 0 
                                         : ms.BeforeOption.DisplayOrder)).ThenBy(ms => ((ms.AfterOption == null) 
                                         ? 0 
                                         : ms.AfterOption.DisplayOrder)).ToList())) {
                // Measures whose ActionId is 0 get no row.
                if ((m.ActionId != 0)) {
                    tempRows.Add(this.PopulateMeasureGrid(this.dgvMeasSelEcoProps, m));
                }
            }
            
            this.dgvMeasSelEcoProps.Rows.AddRange(tempRows.ToArray());

            // Suppress the size calculation on the fly.  Have to set these to 0 so they'll be recalc'd during first paint.
            this._optRowsNeededForDatasetLevel = 0;
            this._optRowsNeededForPropTypeLevel = 0;
            this._optDatasetLevelHeight = 0;
            this._optPropTypeLevelHeight = 0;
            
            this._measRowsNeededForDatasetLevel = 0;
            this._measRowsNeededForPropTypeLevel = 0;
            this._measDatasetLevelHeight = 0;
            this._measPropTypeLevelHeight = 0;

            // SetCatProblems reads the red name cells that FlagProblems set while the rows were
            // built, so it must run after the rows are added; the name column is then refitted
            // with the height-changed handler detached.
            this.SetCatProblems();
            this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            this.dgvMeasSelEcoProps.AutoResizeColumn(0);
            this.SetMeasureNameColumnWidth();
            this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
        }

        /// <summary>
        /// Clears rows and removes every column but the name column, working from the end so the
        /// remaining indexes stay valid, then adds one column per pair of property type and
        /// referenced dataset. Types are sorted by linking group, then (options grid only) by Type,
        /// then by ID, so all columns of a type are adjacent; IsMissingSelection, Paint and
        /// CalcHeaderHeight depend on that adjacency.
        /// </summary>
        private void InitializeGrid(System.Windows.Forms.DataGridView grid) {
            // We want to start by marking the first column in each group with wider dividers on the right so we can visually distinguish the parent/grouping columns.  After that it's playing catch-up against the child EconProperty columns.
            int LastLinkingGroupID = -1;
            int LastParentColumnID = -1;
            System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.EconomicPropertyType> pTypes = new System.Collections.Generic.List<MELTEBEX.BEopt.ObjLibCS.EconomicPropertyType>();
            System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.EconomicDataset> dSets = new System.Collections.Generic.List<MELTEBEX.BEopt.ObjLibCS.EconomicDataset>();
            System.Collections.Generic.IList<string> propTypeLevelHeaders = new System.Collections.Generic.List<string>();
            grid.Rows.Clear();
            for (int i = (grid.Columns.Count - 1); (i > 0); i--) {
                grid.Columns.RemoveAt(i);
            }
            
            if ((this._currentCategory == null)) {
                return;
            }
            
            if ((grid.Name == "dgvOptSelEcoProps")) {
                pTypes = this._currentCategory.OptionEconomicPropertyTypes.OrderBy(p => p.LinkingGroupID).ThenBy(p => p.Type).ThenBy(p => p.EconomicPropertyTypeId).Distinct().ToList();
            }
            else {
                pTypes = this._currentCategory.MeasureEconomicPropertyTypes.OrderBy(p => p.LinkingGroupID).ThenBy(p => p.EconomicPropertyTypeId).Distinct().ToList();
            }
            
            foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertyType p in pTypes) {
                if ((grid.Name == "dgvOptSelEcoProps")) {
                    dSets = p.GetReferencedOptionDatasetsForCategory(this._currentCategory);
                }
                else {
                    dSets = p.GetReferencedMeasureDatasetsForCategory(this._currentCategory);
                }
                foreach (MELTEBEX.BEopt.ObjLibCS.EconomicDataset d in dSets) {
                    System.Windows.Forms.DataGridViewColumn column_loc = new System.Windows.Forms.DataGridViewColumn();
                    // Column names encode three fields as "type ID|dataset ID~economic type", for
                    // example "12|34~Cost", which GetEcoPropTypeIDFromColumnName,
                    // GetDatasetIDFromColumnName and GetEconomicTypeFromColumnName split back into
                    // "12", "34" and "Cost".
                    column_loc.Name = (p.EconomicPropertyTypeId 
                                + ("|" 
                                + (d.ID + ("~" + p.Type))));
                    // The dataset name becomes the visible header of the lower band.
                    column_loc.HeaderText = d.Name;
                    column_loc.CellTemplate = new System.Windows.Forms.DataGridViewTextBoxCell();
                    column_loc.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
                    column_loc.HeaderCell.Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
                    column_loc.ReadOnly = true;

                    // The divider set belongs to the column left of the new one: 6 pixels when a
                    // new linking group starts, 3 when a new property type starts in the same
                    // group, 1 between datasets of one type. Example: types A (group 1, two
                    // datasets), B (group 1, one) and C (group 2) give 6 on the name column, 1
                    // after A's first column, 3 after A's second and 6 after B.
                    int _currIndex = grid.Columns.Add(column_loc);
                    if ((_currIndex > 0)) {
                        if ((LastLinkingGroupID != p.LinkingGroupID)) {
                            LastLinkingGroupID = p.LinkingGroupID;
                            LastParentColumnID = p.EconomicPropertyTypeId;
                            grid.Columns[(_currIndex - 1)].DividerWidth = 6;
                        }
                        else if ((LastParentColumnID != p.EconomicPropertyTypeId)) {
                            LastParentColumnID = p.EconomicPropertyTypeId;
                            grid.Columns[(_currIndex - 1)].DividerWidth = 3;
                        }
                        else {
                            grid.Columns[(_currIndex - 1)].DividerWidth = 1;
                        }
                    }

                    // One header entry per added column keeps the array aligned with column index
                    // minus one.
                    propTypeLevelHeaders.Add(p.Name + System.Environment.NewLine + "[" + p.Units + "]");
                }
            }
            
            // Save these off so we only have to build them once.
            if ((grid.Name == "dgvOptSelEcoProps")) {
                this._optionGridPropTypeLevelHeaders = propTypeLevelHeaders.ToArray();
            }
            else {
                this._measureGridPropTypeLevelHeaders = propTypeLevelHeaders.ToArray();
            }
        }

        /// <summary>
        /// Builds, without adding, the row for one option. Each data cell starts with the
        /// unselected color for the economic type in its column name, takes the value of the
        /// option's first property with the column's type and dataset IDs, and turns to a selected
        /// color only when the group holds a selected option property with that type and dataset
        /// whose OptionId is this option. FlagProblems then sets the name color from those
        /// backgrounds.
        /// </summary>
        private System.Windows.Forms.DataGridViewRow PopulateOptionGrid(System.Windows.Forms.DataGridView grid, MELTEBEX.BEopt.ObjLibCS.Option opt) {
            string ColHdrText = string.Empty;
            string EcoPropTypeID = string.Empty;
            string DatasetID = string.Empty;
            string EconomicType = string.Empty;
            // Rows of an option locked by a case with output draw their text in gray; SelectCell
            // refuses any cell whose text is not ControlText, so the gray also locks the row's
            // cells.
            bool UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput 
                        && opt.UsedInCaseWithOutput);
            System.Windows.Forms.DataGridViewRow r = new System.Windows.Forms.DataGridViewRow();
            
            // Add the first cell wich we use to display the name of the option.
            r.Cells.Add(new System.Windows.Forms.DataGridViewTextBoxCell());
            // Column 0 uses Window colors for both normal and selection backgrounds, so the name
            // never shows a highlight.
            r.Cells[0].ReadOnly = true;
            r.Cells[0].Value = opt.Name;
            r.Cells[0].Style.BackColor = System.Drawing.SystemColors.Window;
            r.Cells[0].Style.SelectionBackColor = System.Drawing.SystemColors.Window;
            r.Cells[0].Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
            r.Cells[0].Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);

            for (int i = 1; (i < grid.Columns.Count); i++) {
                ColHdrText = grid.Columns[i].Name;
                EcoPropTypeID = this.GetEcoPropTypeIDFromColumnName(ColHdrText);
                DatasetID = this.GetDatasetIDFromColumnName(ColHdrText);
                EconomicType = this.GetEconomicTypeFromColumnName(ColHdrText);

                r.Cells.Add(new System.Windows.Forms.DataGridViewTextBoxCell());
                r.Cells[i].ReadOnly = true;
                r.Cells[i].Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                r.Cells[i].Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                // These backgrounds are the selection state itself; SelectCell and
                // IsMissingSelection rely on the four color fields staying distinct.
                r.Cells[i].Style.BackColor = ((EconomicType == MELTEBEX.BEopt.ObjLibCS.EconomicType.Cost.ToString()) ? this.UNSELECTED_COST_COLOR : this.UNSELECTED_LIFETIME_COLOR);
                r.Cells[i].Style.SelectionBackColor = r.Cells[i].Style.BackColor;

                // A cell stays null when the option has no property for that type and dataset, and
                // such a cell can never be selected; IDs are compared as text because the column
                // name stores them that way.
                r.Cells[i].Value = opt.EconProperties.Where(p => (p.EconomicPropertyTypeId.ToString() == EcoPropTypeID) 
                                        && (p.EconomicDatasetId.ToString() == DatasetID)).Select(p => p.Value.ToString()).FirstOrDefault<string>();

                if (((r.Cells[i].Value != null) && (string.IsNullOrEmpty(r.Cells[i].Value.ToString()) == false))) {
                    foreach (System.Collections.Generic.KeyValuePair<string, EconomicProperty> group_member in this._currentGroup.SelectedOptionEconomicProperties) {
                        if ((group_member.Value.EconomicPropertyTypeId.ToString() == EcoPropTypeID) 
                                    && (group_member.Value.EconomicDatasetId.ToString() 
                                    == DatasetID)) {
                            if ((group_member.Value.OptionId == opt.ID)) {
                                // The selected color follows the stored property's own economic
                                // type rather than the column's.
                                r.Cells[i].Style.BackColor = ((group_member.Value.Type.Type == MELTEBEX.BEopt.ObjLibCS.EconomicType.Cost) ? this.SELECTED_COST_COLOR : this.SELECTED_LIFETIME_COLOR);
                                r.Cells[i].Style.SelectionBackColor = r.Cells[i].Style.BackColor;
                                break;
                            }
                        }
                    }
                }
            }
            
            this.FlagProblems(r, grid, UsedInCaseWithOutput);
            return r;
        }

        /// <summary>
        /// Same as PopulateOptionGrid for a measure: the group's selected measure properties are
        /// matched on type, dataset and a MeasureId equal to this measure's ID.
        /// </summary>
        private System.Windows.Forms.DataGridViewRow PopulateMeasureGrid(System.Windows.Forms.DataGridView grid, MELTEBEX.BEopt.ObjLibCS.Measure m) {
            string ColHdrText = string.Empty;
            string EcoPropTypeID = string.Empty;
            string DatasetID = string.Empty;
            string EconomicType = string.Empty;
            bool UsedInCaseWithOutput = (this._currentGroup.IsInCaseWithOutput 
                        && m.UsedInCaseWithOutput);
            System.Windows.Forms.DataGridViewRow r = new System.Windows.Forms.DataGridViewRow();

            // Add the first cell wich we use to display the name of the option.
            r.Cells.Add(new System.Windows.Forms.DataGridViewTextBoxCell());
            r.Cells[0].ReadOnly = true;
            r.Cells[0].Value = m.Name;
            r.Cells[0].Style.BackColor = System.Drawing.SystemColors.Window;
            r.Cells[0].Style.SelectionBackColor = System.Drawing.SystemColors.Window;
            r.Cells[0].Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
            r.Cells[0].Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
            
            for (int i = 1; (i < grid.Columns.Count); i++) {
                ColHdrText = grid.Columns[i].Name;
                EcoPropTypeID = this.GetEcoPropTypeIDFromColumnName(ColHdrText);
                DatasetID = this.GetDatasetIDFromColumnName(ColHdrText);
                EconomicType = this.GetEconomicTypeFromColumnName(ColHdrText);
                r.Cells.Add(new System.Windows.Forms.DataGridViewTextBoxCell());
                r.Cells[i].ReadOnly = true;
                r.Cells[i].Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                r.Cells[i].Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                r.Cells[i].Style.BackColor = ((EconomicType == MELTEBEX.BEopt.ObjLibCS.EconomicType.Cost.ToString()) ? this.UNSELECTED_COST_COLOR : this.UNSELECTED_LIFETIME_COLOR);
                r.Cells[i].Style.SelectionBackColor = r.Cells[i].Style.BackColor;
                
                r.Cells[i].Value = m.EconProperties.Where(p => (p.EconomicPropertyTypeId.ToString() == EcoPropTypeID) 
                                        && (p.EconomicDatasetId.ToString() == DatasetID)).Select(p => p.Value.ToString()).FirstOrDefault<string>();

                if (((r.Cells[i].Value != null) && (string.IsNullOrEmpty(r.Cells[i].Value.ToString()) == false))) {
                    foreach (System.Collections.Generic.KeyValuePair<string, EconomicProperty> group_member in this._currentGroup.SelectedMeasureEconomicProperties) {
                        if ((group_member.Value.EconomicPropertyTypeId.ToString() == EcoPropTypeID) 
                                    && (group_member.Value.EconomicDatasetId.ToString() 
                                    == DatasetID)) {
                            if ((group_member.Value.MeasureId == m.ID)) {
                                r.Cells[i].Style.BackColor = ((group_member.Value.Type.Type == MELTEBEX.BEopt.ObjLibCS.EconomicType.Cost) ? this.SELECTED_COST_COLOR : this.SELECTED_LIFETIME_COLOR);
                                r.Cells[i].Style.SelectionBackColor = r.Cells[i].Style.BackColor;
                                break;
                            }
                        }
                    }
                }
            }
            
            this.FlagProblems(r, grid, UsedInCaseWithOutput);
            return r;
        }

        /// <summary>
        /// Applies one click. It refuses the name column, the header row, cells whose text is not
        /// ControlText, and cells already in a selected color, so a click never clears a selection.
        /// The cell turns to its selected color, every other cell of the same property type in the
        /// row returns to its unselected color, and the group receives each of those cells'
        /// properties through SelectEconomicProperty, with the second argument false only for the
        /// clicked cell.
        /// </summary>
        private void SelectCell(System.Windows.Forms.DataGridViewCell c, string TypeID, System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.EconomicProperty> ecoProps, bool UsedInCaseWithOutput) {
            if (((c.ColumnIndex < 1) 
                        || ((c.RowIndex == -1) 
                        || ((c.Style.ForeColor != System.Drawing.SystemColors.ControlText) 
                        || ((c.Style.BackColor != this.UNSELECTED_COST_COLOR) 
                        && (c.Style.BackColor != this.UNSELECTED_LIFETIME_COLOR)))))) {
                return;
            }
            
            // Change UNSELECTED to SELECTED.
            if ((c.Style.BackColor == this.UNSELECTED_COST_COLOR)) {
                c.Style.BackColor = this.SELECTED_COST_COLOR;
                c.Style.SelectionBackColor = this.SELECTED_COST_COLOR;
            }
            else {
                c.Style.BackColor = this.SELECTED_LIFETIME_COLOR;
                c.Style.SelectionBackColor = this.SELECTED_LIFETIME_COLOR;
            }
            
            // Change the other associated dataset options for this property to UNSELECTED.
            foreach (System.Windows.Forms.DataGridViewCell col in c.DataGridView.Rows[c.RowIndex].Cells) {
                // Cells are matched to the clicked one by type ID alone, so every dataset column
                // of that property in this row is visited, blank ones included.
                if (((col.ColumnIndex > 0) 
                            && (this.GetEcoPropTypeIDFromColumnName(col.OwningColumn.Name) == TypeID))) {
                    if ((col != c)) {
                        // The kind is read from the current color: a cost color, selected or not,
                        // becomes unselected cost, and any other color becomes unselected
                        // lifetime.
                        col.Style.BackColor = (((col.Style.BackColor == this.SELECTED_COST_COLOR) 
                                        || (col.Style.BackColor == this.UNSELECTED_COST_COLOR))
                                        ? this.UNSELECTED_COST_COLOR
                                        : this.UNSELECTED_LIFETIME_COLOR);
                        // Evaluated after BackColor was just reassigned, so it yields the same
                        // color as BackColor.
                        col.Style.SelectionBackColor = (((col.Style.BackColor == this.SELECTED_COST_COLOR) 
                                        || (col.Style.BackColor == this.UNSELECTED_COST_COLOR))
                                        ? this.UNSELECTED_COST_COLOR
                                        : this.UNSELECTED_LIFETIME_COLOR);
                    }

                    c.Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                    c.Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);

                    // The matching property comes from the row's own option or measure, found by
                    // type ID and the cell's dataset ID; a cell with no matching property sends
                    // nothing to the group.
                    foreach (EconomicProperty p in ecoProps) {
                        if ((p.EconomicPropertyTypeId.ToString() == TypeID) 
                                    && (p.EconomicDatasetId.ToString() 
                                    == this.GetDatasetIDFromColumnName(col.OwningColumn.Name))) {
                            this._currentGroup.SelectEconomicProperty(p, (col != c));
                            break;
                        }
                    }
                }
            }

            // Recolors the row's name so a completed row loses its red.
            FlagProblems(c.DataGridView.Rows[c.RowIndex], c.DataGridView, UsedInCaseWithOutput);
        }

        /// <summary>
        /// The red set here is compared with Color.Red by SetCatProblems and
        /// GoToFirstMissingSelection to find incomplete rows.
        /// </summary>
        private void FlagProblems(System.Windows.Forms.DataGridViewRow r, System.Windows.Forms.DataGridView grid, bool UsedInCaseWithOutput) {
            if (this.IsMissingSelection(r, grid)) {
                r.Cells[0].Style.ForeColor = System.Drawing.Color.Red;
                r.Cells[0].Style.SelectionForeColor = System.Drawing.Color.Red;
            }
            else {
                r.Cells[0].Style.ForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
                r.Cells[0].Style.SelectionForeColor = (UsedInCaseWithOutput ? System.Drawing.SystemColors.GrayText : System.Drawing.SystemColors.ControlText);
            }
        }

        /// <summary>
        /// Scans columns left to right in runs of equal type ID and returns true at the first run
        /// with no cell in a selected color. Example: type A in columns 1–2 with column 1 selected
        /// and type B in column 3 unselected passes A, then returns true after the loop for B. A
        /// row with no data columns returns false, and a run whose cells are all blank counts as
        /// missing.
        /// </summary>
        private bool IsMissingSelection(System.Windows.Forms.DataGridViewRow r, System.Windows.Forms.DataGridView grid) {
            bool CategoryIsOK = true;
            string LastEcoPropTypeID = string.Empty;
            string ThisEcoPropTypeID = string.Empty;
            
            for (int i = 1; (i < r.Cells.Count); i++) {
                // Column names come from the grid and colors from the row, so the row must have
                // been built for the grid's current columns.
                ThisEcoPropTypeID = this.GetEcoPropTypeIDFromColumnName(grid.Columns[i].Name);
                if ((LastEcoPropTypeID != ThisEcoPropTypeID)) {
                    if ((CategoryIsOK == false)) {
                        return true;
                    }
                    LastEcoPropTypeID = ThisEcoPropTypeID;
                    CategoryIsOK = false;
                }
                if (((r.Cells[i].Style.BackColor == this.SELECTED_COST_COLOR) 
                            || (r.Cells[i].Style.BackColor == this.SELECTED_LIFETIME_COLOR))) {
                    CategoryIsOK = true;
                }
            }
            
            if ((CategoryIsOK == false)) {
                return true;
            }
            
            return false;
        }

        /// <summary>
        /// Returns true only when the group was saved. If its selections are unsaved or it is
        /// listed as missing, the answer comes from a prompt when ShowMessage is true and the group
        /// is not listed, and is Yes otherwise; in any other case it starts as No. Cancel sets
        /// CancelFlag and returns false. A No still becomes Yes when the category list holds any
        /// entry, or when the group's selections are clean but it is deleted, dirty or new.
        /// </summary>
        private bool SaveGroup(bool ShowMessage, MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup GroupToSave) {
            System.Windows.Forms.DialogResult answer;
            bool Added = GroupToSave.IsNew;

            if ((GroupToSave.AreSelectionsDirty || this._groupsWithMissingSelections.Contains(GroupToSave))) {
                if ((ShowMessage && (this._groupsWithMissingSelections.Contains(GroupToSave) == false))) {
                    answer = System.Windows.Forms.MessageBox.Show("Do you want to save your changes to Cost Group '" + GroupToSave.Name + "'?", "Save Changes?", System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                }
                else {
                    answer = System.Windows.Forms.DialogResult.Yes;
                }
            }
            else {
                answer = System.Windows.Forms.DialogResult.No;
            }
            
            if ((answer == System.Windows.Forms.DialogResult.Cancel)) {
                this.CancelFlag = true;
                return false;
            }
            
            if ((answer != System.Windows.Forms.DialogResult.Yes) 
                        && (this._categoryIDsWithMissingSelections.Count > 0)) {
                answer = System.Windows.Forms.DialogResult.Yes;
            }
            
            if ((answer != System.Windows.Forms.DialogResult.Yes) 
                        && (GroupToSave.AreSelectionsDirty == false)) {
                if (((GroupToSave.IsDeleted 
                            || (GroupToSave.IsDirty || GroupToSave.IsNew)))) {
                    answer = System.Windows.Forms.DialogResult.Yes;
                }
            }
            
            if ((answer == System.Windows.Forms.DialogResult.Yes)) {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // Any save marks the project for zipping on close.
                this.NeedToZip = true;
                // Added keeps IsNew from before SaveSelections; a new group joins the project list
                // unless it was deleted before its first save.
                if ((Added && (GroupToSave.IsDeleted == false))) {
                    MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.Add(GroupToSave);
                }
                
                GroupToSave.SaveSelections(System.Guid.Empty);
                
                if (Added) {
                    // For a newly added group the missing-category list is rebuilt from the
                    // project.
                    this._categoryIDsWithMissingSelections = MELTEBEX.BEopt.ObjLibCS.BEoptProject.GetCategoryIDsWithMissingSelections(GroupToSave);
                }
                
                GroupToSave.AreSelectionsDirty = false;

                // Membership in _groupsWithMissingSelections is re-evaluated after every save,
                // which is what eventually unblocks Save As, Load and closing.
                if (this.UsedInCaseAndHasMissingSelections(GroupToSave)) {
                    if ((this._groupsWithMissingSelections.Contains(GroupToSave) == false)) {
                        this._groupsWithMissingSelections.Add(GroupToSave);
                    }
                }
                else {
                    // Removing a group that is not listed leaves the list unchanged.
                    this._groupsWithMissingSelections.Remove(GroupToSave);
                }
                
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                return true;
            }
            
            return false;
        }

        /// <summary>
        /// Returns the text before the first "|"; null or empty gives an empty string. The name
        /// must contain "|", so callers start at column 1, past the name column whose name has
        /// none.
        /// </summary>
        private string GetEcoPropTypeIDFromColumnName(string ColName) {
            if (string.IsNullOrEmpty(ColName)) {
                return string.Empty;
            }

            return ColName.Substring(0, ColName.IndexOf("|"));
        }

        /// <summary>
        /// Returns the text between "|" and "~": for "12|34~Cost" the start is 2 + 1 = 3 and the
        /// length 5 − 2 − 1 = 2, giving "34".
        /// </summary>
        private string GetDatasetIDFromColumnName(string ColName) {
            if (string.IsNullOrEmpty(ColName)) {
                return string.Empty;
            }
            
            return ColName.Substring((ColName.IndexOf("|") + 1), ((ColName.IndexOf("~") - ColName.IndexOf("|")) 
                            - 1));
        }

        /// <summary>
        /// Returns everything after "~", which the Populate methods compare with the string form of
        /// EconomicType.Cost to pick cost or lifetime colors.
        /// </summary>
        private string GetEconomicTypeFromColumnName(string ColName) {
            if (string.IsNullOrEmpty(ColName)) {
                return string.Empty;
            }
            
            return ColName.Substring((ColName.IndexOf("~") + 1));
        }

        /// <summary>
        /// Lets the user choose the default group for new projects from the groups not flagged as
        /// deleted, with the current default preselected when it is among them. Cancelling changes
        /// nothing. A picked name resolves to the first group with that name; if none does, the
        /// first group in the project list is used. The database and the title change only when the
        /// default actually moves.
        /// </summary>
        private void SetDefaultGroup() {
            System.Collections.Generic.IList<string> g_names = new System.Collections.Generic.List<string>();
            System.Collections.Generic.IList<System.Data.SQLite.SQLiteParameter> prms = new System.Collections.Generic.List<System.Data.SQLite.SQLiteParameter>();
            EconomicPropertySelectionGroup NewDefaultGroup = null;
            System.Data.SQLite.SQLiteCommand cmd = null;
            System.Collections.Generic.IList<string> defaultGrps = new System.Collections.Generic.List<string>();

            foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                if ((g.IsDeleted == false)) {
                    g_names.Add(g.Name);
                }
                // g_names already includes g at this point when g is not deleted, so a deleted
                // default group is never preselected.
                if (MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID == g.ID 
                            && g_names.Contains(g.Name)) {
                    defaultGrps.Add(g.Name);
                }
            }
            
            MELTEBEX.BEopt.BEoptCommon.ListSelectionForm input = new MELTEBEX.BEopt.BEoptCommon.ListSelectionForm("Select a group to use as the default for new projects:", "Set Default Cost Group", g_names, defaultGrps, true, null);

            if ((input.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)) {
                foreach (MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g in MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups) {
                    if ((g.Name == input.SelectedItems[0])) {
                        NewDefaultGroup = g;
                        break;
                    }
                }
            }
            else {
                return;
            }
            
            if ((NewDefaultGroup == null)) {
                NewDefaultGroup = MELTEBEX.BEopt.ObjLibCS.BEoptProject.EconomicPropertySelectionGroups.Select(g => g).FirstOrDefault();
            }

            cmd = MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand;
            cmd.Parameters.Clear();
            if ((MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID != NewDefaultGroup.ID)) {
                MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID = NewDefaultGroup.ID;
                prms.Add(new System.Data.SQLite.SQLiteParameter("@NewDefault", NewDefaultGroup.ID.ToString()));
                // The UPDATE has no WHERE clause and so sets the column on every DBSettings row.
                DBManagement.SaveObject(cmd, prms, "UPDATE DBSettings SET NewProjectDefaultSelectionGroupGUID = @NewDefault;");
                // The title is rebuilt so the default-group suffix appears or disappears with the
                // change.
                this.Text = ("Cost Selector - " + this._currentGroup.Name);

                if ((this._currentGroup.ID == NewDefaultGroup.ID)) {
                    this.Text = (this.Text + " (Default Group for New Projects)");
                }
            }
        }

        /// <summary>
        /// True when g matters for some case and the project reports it as having missing
        /// selections. The case filter keeps every case when g is the default group and otherwise
        /// the cases using g; projecting each to g itself and applying Distinct leaves at most one
        /// element, g. With no cases in the project the result is false, even for the default
        /// group.
        /// </summary>
        private bool UsedInCaseAndHasMissingSelections(MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g) {
            System.Collections.Generic.IList<MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup> groupsToCheck = MELTEBEX.BEopt.ObjLibCS.BEoptProject.Cases.Where(c => ((c.EconomicPropertySelectionGroup.ID == g.ID) 
                    || (g.ID == MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID))).Select(c => g).Distinct().ToList();

            if ((groupsToCheck.Count == 0)) {
                return false;
            }
            
            System.Collections.Generic.IList<string> missingSelectionGroups = MELTEBEX.BEopt.ObjLibCS.BEoptProject.GetGroupsWithMissingSelections(groupsToCheck);
            if ((missingSelectionGroups.Count == 0)) {
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Makes g current; null is ignored. It retitles the form, recomputes which categories of g
        /// lack selections and redraws the list. Unless suppressed, when such categories exist it
        /// selects the first one and jumps to its first red row; if that category is already
        /// selected no selection change would reach ChangeCategory, so the grids are rebuilt
        /// directly.
        /// </summary>
        private void ChangeGroup(MELTEBEX.BEopt.ObjLibCS.EconomicPropertySelectionGroup g, bool SuppressCategoryRefresh = false) {
            MELTEBEX.BEopt.ObjLibCS.Category DesiredCat = null;

            if ((g == null)) {
                return;
            }
            
            this._currentGroup = g;
            this.Text = ("Cost Selector - " + this._currentGroup.Name);
            if ((this._currentGroup.ID == MELTEBEX.BEopt.ObjLibCS.BEoptProject.DefaultSelectionGroupID)) {
                this.Text = (this.Text + " (Default Group for New Projects)");
            }

            // Banner visibility depends on the group; AdjustScreenLayout, called from
            // SetCatProblems, moves the controls to match.
            this.txtBanner.Visible = this._currentGroup.IsInCaseWithOutput;
            
            if ((this._currentGroup != null)) {
                this._categoryIDsWithMissingSelections = MELTEBEX.BEopt.ObjLibCS.BEoptProject.GetCategoryIDsWithMissingSelections(this._currentGroup);
            }

            this.cbCategories.Invalidate();
            
            if (((this._categoryIDsWithMissingSelections.Count > 0) 
                        && (SuppressCategoryRefresh == false))) {
                // The Count check above guarantees FirstOrDefault returns an entry here.
                DesiredCat = MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories.Where(c => (c.ID == this._categoryIDsWithMissingSelections.FirstOrDefault().Item1)).FirstOrDefault();
                
                if ((this.cbCategories.SelectedItem != DesiredCat)) {
                    this.cbCategories.SelectedItem = DesiredCat;
                }
                else {
                    this.RefreshGrids();
                }
            }
            else {
                this.RefreshGrids();
            }
            
            if (((this._categoryIDsWithMissingSelections.Count > 0) 
                        && (SuppressCategoryRefresh == false))) {
                this.GoToFirstMissingSelection(false, false);
            }
        }

        /// <summary>
        /// Compares by reference, so only a different category object rebuilds the grids.
        /// </summary>
        private void ChangeCategory(MELTEBEX.BEopt.ObjLibCS.Category c) {
            if ((this._currentCategory == c)) {
                return;
            }

            this._currentCategory = c;
            this.RefreshGrids();
        }

        /// <summary>
        /// Recomputes the current category's entry in _categoryIDsWithMissingSelections from the
        /// grids. The options grid contributes 1 and the measures grid 2 when any red-named row
        /// still lacks a selection, so 3 means both tabs. The old entry is removed and, if problems
        /// remain, reinserted at the same position, preserving the order from which
        /// GoToFirstMissingSelection and ChangeGroup take the first entry.
        /// </summary>
        private void SetCatProblems() {
            int _problemFlags = 0;
            int _existingRow = -1;
            const int FLAG_OPTIONS = 1;
            const int FLAG_MEASURES = 2;

            if ((this._currentCategory == null)) {
                return;
            }
            
            foreach (System.Windows.Forms.DataGridViewRow r in this.dgvOptSelEcoProps.Rows) {
                if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                    // Only rows already marked red by FlagProblems are rechecked, so the red
                    // marker must be current before this runs.
                    _problemFlags = (this.IsMissingSelection(r, this.dgvOptSelEcoProps) ? FLAG_OPTIONS : 0);
                    if ((_problemFlags > 0)) {
                        break;
                    }
                }
            }

            // The measures result is added to the options result, giving 1, 2 or 3.
            foreach (System.Windows.Forms.DataGridViewRow r in this.dgvMeasSelEcoProps.Rows) {
                if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                    _problemFlags = (_problemFlags 
                                + (this.IsMissingSelection(r, this.dgvMeasSelEcoProps) ? FLAG_MEASURES : 0));
                    if ((_problemFlags > 1)) {
                        break;
                    }
                }
            }

            // Searches from the end and removes the first match found, remembering its index.
            for (int i = (this._categoryIDsWithMissingSelections.Count - 1); 0 <= i; i--) {
                if ((this._categoryIDsWithMissingSelections[i].Item1 
                            == this._currentCategory.ID)) {
                    this._categoryIDsWithMissingSelections.RemoveAt(i);
                    _existingRow = i;
                    break;
                }
            }
            
            if ((_problemFlags > 0)) {
                // When the removed entry was last, _existingRow equals the new count and the entry
                // is appended, which is the same position.
                if (((_existingRow >= 0) 
                            && (_existingRow < this._categoryIDsWithMissingSelections.Count))) {
                    this._categoryIDsWithMissingSelections.Insert(_existingRow, Tuple.Create(this._currentCategory.ID, _problemFlags));
                }
                else {
                    this._categoryIDsWithMissingSelections.Add(Tuple.Create(this._currentCategory.ID, _problemFlags));
                }
            }

            // Repaints the tab and category colors from the updated list, then adjusts the layout
            // for the banner.
            this.tcCosts.Invalidate(true);
            this.cbCategories.Invalidate();
            this.AdjustScreenLayout();
        }

        /// <summary>
        /// Moves the controls below the banner by its height, 20 when visible and 0 otherwise.
        /// Example: with the banner shown the category list sits at 62 and the tab control at 97,
        /// and the tab control's height is stretched to end 6 pixels above the Close button.
        /// </summary>
        private void AdjustScreenLayout() {
            if ((this.txtBanner.Visible == true)) {
                this.txtBanner.Height = 20;
            }
            else {
                this.txtBanner.Height = 0;
            }

            this.lblCategory.Top = (45 + this.txtBanner.Height);
            this.lblLegend.Top = (45 + this.txtBanner.Height);
            this.txtSelCost.Top = (33 + this.txtBanner.Height);
            this.txtSelLife.Top = (53 + this.txtBanner.Height);
            this.txtUnSelCost.Top = (33 + this.txtBanner.Height);
            this.txtUnSelLife.Top = (53 + this.txtBanner.Height);
            this.cbCategories.Top = (42 + this.txtBanner.Height);
            this.tcCosts.Top = (77 + this.txtBanner.Height);
            this.tcCosts.Height = (this.btnClose.Top - this.tcCosts.Top - 6);
        }

        /// <summary>
        /// Counts the lines str needs when wrapped into width. Each Environment.NewLine segment
        /// counts one line when its measured width plus 1 is below width; a longer segment is split
        /// at spaces into several lines. Zero width or empty text give 0; a negative width makes
        /// each word its own line. Example: "Unit Cost", newline, "[units]", where only "Unit Cost"
        /// is too wide, gives "Unit", "Cost" and "[units]", so 3.
        /// </summary>
        private System.Int32 RowsNeededForString(string str, System.Int32 width, System.Drawing.Font fnt, System.Drawing.Graphics g) {
            /* Takes a width (in pixels), returns the amount of lines it will use up (NLines).
             * Works back from right edge of the provided Width, doesn't care what units you 
             * use for width AS LONG AS YOU'RE USING THE SAME SCALE (assumes MeasureString returns px). */
            if (((width == 0) 
                        || string.IsNullOrEmpty(str))) {
                return 0;
            }
            
            int LastSpace = -1;
            int LastBreak = -1;
            System.String tmpStr = str;
            System.String tmpLine = string.Empty;
            System.String tmpLine2 = string.Empty;
            System.Collections.Generic.IList<string> lines = new System.Collections.Generic.List<string>();
            while ((string.IsNullOrEmpty(tmpStr) == false)) {
                LastBreak = tmpStr.IndexOf(System.Environment.NewLine);
                // A break at index 0 counts as no break, so text starting with a newline is
                // measured as one segment.
                tmpLine = (((LastBreak < 1) 
                                ? tmpStr 
                                : tmpStr.Substring(0, LastBreak)));
                SizeF MeasureMe = g.MeasureString(tmpLine, fnt);
                // Widths are truncated to whole pixels and padded by 1 before the strict
                // comparison: with width 60, text 58.4 wide fits (59 < 60) but text 59.0 wide does
                // not.
                if ((((int)MeasureMe.Width + 1) < width)) {
                    lines.Add(tmpLine);
                    // The remainder skips two characters past the break, the length of
                    // Environment.NewLine on Windows.
                    tmpStr = ((LastBreak < 1) 
                                ? string.Empty 
                                : tmpStr.Substring((LastBreak + 2)));
                    continue;
                }
                
                while ((string.IsNullOrEmpty(tmpLine) == false)) {
                    LastSpace = -1;
                    tmpLine2 = tmpLine;
                    // Trims one word at a time from the right until the remainder fits or no inner
                    // space is left.
                    while ((((int)g.MeasureString(tmpLine2, fnt).Width + 1) >= width)) {
                        LastSpace = tmpLine2.LastIndexOf(" ");
                        if ((LastSpace < 1)) {
                            break;
                        }
                        
                        tmpLine2 = tmpLine2.Substring(0, LastSpace);
                    }
                    
                    // When LastSpace is below 1 the line is cut at its first space, or kept whole
                    // if it has none, so every pass consumes at least one word and the loop ends.
                    if ((LastSpace < 1)) {
                        LastSpace = tmpLine.IndexOf(" ");
                        tmpLine2 = ((LastSpace < 1) 
                                    ? tmpLine 
                                    : tmpLine.Substring(0, LastSpace));
                    }
                    
                    lines.Add(tmpLine2);
                    
                    tmpLine = ((LastSpace < 1) 
                                ? string.Empty 
                                : tmpLine.Substring((LastSpace + 1)));
                }
                
                tmpStr = ((LastBreak < 1) 
                            ? string.Empty 
                            : tmpStr.Substring((LastBreak + 2)));
            }
            
            return lines.Count;
        }

        /// <summary>
        /// Aims the view at a missing selection. It returns at once when no category lacks
        /// selections, or when DoNotChangeCategory is true and a loaded category is complete. It
        /// switches to the first listed category when DoNotChangeCategory is false or no category
        /// is loaded; in that case, or when GoToTabWithMissingSelections is true, it selects the
        /// first tab holding a red row, options first, and scrolls that row to the top; otherwise
        /// it scrolls only within the visible tab.
        /// </summary>
        private void GoToFirstMissingSelection(bool DoNotChangeCategory = false, bool GoToTabWithMissingSelections = false) {

            // With DoNotChangeCategory true this is true only when no category is loaded, since a
            // loaded complete category returns at the check below; with it false this is always
            // true.
            bool _isSelectedCategoryMissingItems = (DoNotChangeCategory == false) 
                            || ((this._currentCategory == null) 
                            || (this.IsCatMissingSelections(this._currentCategory.ID) == false));

            if ((this._categoryIDsWithMissingSelections.Count == 0)) {
                return;
            }

            if (DoNotChangeCategory && (this._currentCategory != null)
                    && (this.IsCatMissingSelections(this._currentCategory.ID) == false)) {
                return;
            }

            if (_isSelectedCategoryMissingItems) {
	            // Pick a category to go a [the first?] category missing selections.
                this.ChangeCategory(MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories.Where(c => (c.ID == this._categoryIDsWithMissingSelections[0].Item1)).FirstOrDefault());

                // ChangeCategory has already loaded the category, so the list's index is synced
                // with the handler detached to avoid a second call.
                this.cbCategories.SelectedIndexChanged -= new System.EventHandler(this.cbCategories_SelectedIndexChanged);
                for (int i = 0; (i 
                            < MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories.Count); i++) {
                    if ((MELTEBEX.BEopt.ObjLibCS.BEoptProject.AllCategories[i].ID == this._currentCategory.ID)) {
                        this.cbCategories.SelectedIndex = i;
                        break;
                    }
                }
                this.cbCategories.SelectedIndexChanged += new System.EventHandler(this.cbCategories_SelectedIndexChanged);
            }

            if ((GoToTabWithMissingSelections || _isSelectedCategoryMissingItems)) {
                // Change to whichever tab has the missing selections if we're changing categories, first tab w/missing gets priority. 
                foreach (DataGridViewRow r in this.dgvOptSelEcoProps.Rows) {
                    if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                        // Tab 0 holds the options grid and tab 1 the measures grid, in the order
                        // InitializeComponent adds them.
                        this.tcCosts.SelectTab(0);
                        this.dgvOptSelEcoProps.FirstDisplayedScrollingRowIndex = r.Index;
                        return;
                    }
                }

                foreach (DataGridViewRow r in this.dgvMeasSelEcoProps.Rows) {
                    if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                        this.tcCosts.SelectTab(1);
                        this.dgvMeasSelEcoProps.FirstDisplayedScrollingRowIndex = r.Index;
                        return;
                    }
                }
            }
            else {
                // Keep the current tab, find the first problem on the visible tab to take them to.
                // If theres none on the visible tab, they're just going to have to find it themselves.
                if ((this.tcCosts.SelectedIndex == 0)) {
                    foreach (DataGridViewRow r in this.dgvOptSelEcoProps.Rows) {
                        if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                            this.dgvOptSelEcoProps.FirstDisplayedScrollingRowIndex = r.Index;
                            return;
                        }
                    }
                }
                else {
                    foreach (DataGridViewRow r in this.dgvMeasSelEcoProps.Rows) {
                        if ((r.Cells[0].Style.ForeColor == System.Drawing.Color.Red)) {
                            this.dgvMeasSelEcoProps.FirstDisplayedScrollingRowIndex = r.Index;
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Leaves at least 200 pixels of the grid for data columns. Example: a 600-pixel grid whose
        /// name column fits to 450 gets a fixed width of 400; a fit of 300 stays auto-sized to its
        /// cells.
        /// </summary>
        private void SetMeasureNameColumnWidth() {
            if ((this.dgvMeasSelEcoProps.Columns[0].Width > (this.dgvMeasSelEcoProps.Width - 200))) {
                this.dgvMeasSelEcoProps.Columns[0].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
                this.dgvMeasSelEcoProps.Columns[0].Width = (this.dgvMeasSelEcoProps.Width - 200);
            }
            else {
                this.dgvMeasSelEcoProps.Columns[0].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
                this.dgvMeasSelEcoProps.AutoResizeColumn(0);
            }
        }

        /// <summary>
        /// Works out both header bands for a grid and sets its ColumnHeadersHeight. Each band's
        /// height is its tallest single-line text height plus 1, times the most lines any header in
        /// it needs, plus 3 for datasets and 5 for property types. Example: a measured line of 13.4
        /// becomes 14; with at most 2 dataset lines and 3 type lines that gives 31 and 47, and a
        /// header of 31 + 47 + 3 = 81.
        /// </summary>
        private void CalcHeaderHeight(System.Windows.Forms.DataGridView dgv, System.Drawing.Graphics g, ref int TotalColumnWidth, ref int RowsNeededForDatasetLevel, ref int RowsNeededForPropTypeLevel, ref int DatasetLevelHeight, ref int PropTypeLevelHeight, ref string[] GridPropTypeLevelHeaders, ref int ColWidthPropTypeLevel) {
            int TmpRows = 0;
            int TmpHeight = 0;
            string PrevTypeID = string.Empty;
            string CurrTypeID = string.Empty;
            System.Windows.Forms.DataGridViewCellStyle ColHdrStyle = dgv.ColumnHeadersDefaultCellStyle;
            RowsNeededForDatasetLevel = 0;
            RowsNeededForPropTypeLevel = 0;
            DatasetLevelHeight = 0;
            PropTypeLevelHeight = 0;
            TotalColumnWidth = 0;

            // TotalColumnWidth includes the name column.
            foreach (DataGridViewColumn col in dgv.Columns) {
                TotalColumnWidth = (TotalColumnWidth + col.Width);
            }

            for (int i = 1; (i < dgv.Columns.Count); i++) {
                CurrTypeID = this.GetEcoPropTypeIDFromColumnName(dgv.Columns[i].Name);
                if ((PrevTypeID != CurrTypeID)) {
                    // Reset and recomputed at the first column of each run as the sum of that
                    // run's widths, which is the width the spanning header text wraps into.
                    ColWidthPropTypeLevel = 0;
                    PrevTypeID = CurrTypeID;
                    for (int x = i; (x < dgv.Columns.Count); x++) {
                        if ((PrevTypeID != this.GetEcoPropTypeIDFromColumnName(dgv.Columns[x].Name))) {
                            break;
                        }
                        ColWidthPropTypeLevel = (ColWidthPropTypeLevel + dgv.Columns[x].Width);
                    }
                }
                // Dataset headers wrap within their own column width.
                TmpRows = this.RowsNeededForString(dgv.Columns[i].HeaderText, dgv.Columns[i].Width, ColHdrStyle.Font, g);
                if ((TmpRows > RowsNeededForDatasetLevel)) {
                    RowsNeededForDatasetLevel = TmpRows;
                }
                
                // Newlines are removed before measuring, so the height is that of one line.
                SizeF szDSHdr = g.MeasureString(dgv.Columns[i].HeaderText.Replace(System.Environment.NewLine, string.Empty), ColHdrStyle.Font);
                TmpHeight = ((int)szDSHdr.Height + 1);
                if ((DatasetLevelHeight < TmpHeight)) {
                    DatasetLevelHeight = TmpHeight;
                }
                
                // Six pixels are taken off to match the TotalWidth − 6 width Paint gives the
                // spanning header text.
                TmpRows = this.RowsNeededForString(GridPropTypeLevelHeaders[(i - 1)], (ColWidthPropTypeLevel - 6), ColHdrStyle.Font, g);

                if ((TmpRows > RowsNeededForPropTypeLevel)) {
                    RowsNeededForPropTypeLevel = TmpRows;
                }
                
                TmpHeight = ((int)g.MeasureString(GridPropTypeLevelHeaders[(i - 1)].Replace(System.Environment.NewLine, string.Empty), ColHdrStyle.Font).Height + 1);
                if ((PropTypeLevelHeight < TmpHeight)) {
                    PropTypeLevelHeight = TmpHeight;
                }
            }
            
            // When every header measures 0 lines, as with no data columns, the heights become 3
            // and 5 and the next Paint calls this again because a cached row count is still 0.
            DatasetLevelHeight = ((DatasetLevelHeight * RowsNeededForDatasetLevel) + 3);
            PropTypeLevelHeight = ((PropTypeLevelHeight * RowsNeededForPropTypeLevel) + 5);

            this.dgvOptSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged -= new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            // The extra 3 pixels leave room for the gap CellPainting puts between the bands; both
            // grids' height-changed handlers are detached so this assignment triggers no jump.
            dgv.ColumnHeadersHeight = (DatasetLevelHeight + (PropTypeLevelHeight + 3));
            this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
        }
        
        /// <summary>
        /// True when any entry's category ID equals CatID; the flag value is not checked.
        /// </summary>
        private bool IsCatMissingSelections(System.Int32 CatID) {
            foreach (Tuple<int, int> p in this._categoryIDsWithMissingSelections) {
                if ((p.Item1 == CatID)) {
                    return true;
                }
            }
            return false;
       }

        #endregion
        #region Cost Selector Variables and Constants

        /// <summary>
        /// These four colors are the selection state read back by SelectCell and
        /// IsMissingSelection, and they repeat the legend text box colors set in
        /// InitializeComponent, so a change here has to be mirrored there.
        /// </summary>
        private System.Drawing.Color SELECTED_COST_COLOR = System.Drawing.Color.LimeGreen;
        private System.Drawing.Color SELECTED_LIFETIME_COLOR = System.Drawing.Color.Orange;
        private System.Drawing.Color UNSELECTED_COST_COLOR = System.Drawing.Color.LightGreen;
        private System.Drawing.Color UNSELECTED_LIFETIME_COLOR = System.Drawing.Color.Moccasin;
        /// <summary>
        /// Pairs of category ID and problem flags for the current group. Order matters, since
        /// ChangeGroup and GoToFirstMissingSelection go to the first entry; entries written by
        /// SetCatProblems carry 1 for options, 2 for measures and 3 for both.
        /// </summary>
        private System.Collections.Generic.IList<Tuple<Int32, Int32>> _categoryIDsWithMissingSelections = new System.Collections.Generic.List<Tuple<Int32, Int32>>();
        /// <summary>
        /// Raised by every save and by the constructor when automatic selection reports a change;
        /// FormClosing zips the project when it is set.
        /// </summary>
        public bool NeedToZip {get;private set;}
        /// <summary>
        /// Field initializers run before the constructor body, so this captures the project's dirty
        /// flag before the form does any work.
        /// </summary>
        private bool _isProjectDirty = ApplicationInfo.IsProjectDirty;
        #endregion
        #region Dispose

        /// <summary>
        /// Disposes the component container before the base form.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if ((disposing && (components != null))) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
        #region Windows Form Designer generated code

        /// <summary>
        /// Creates and lays out the controls and wires every event handler used above. The category
        /// list and tab control are owner-drawn so their DrawItem handlers run; both grids are
        /// read-only with programmatic editing, so clicks only select; each grid's name column is
        /// frozen with a 200-pixel minimum; Close is the form's CancelButton, so Escape also ends
        /// in FormClosing.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CostSelector));
            this.cbCategories = new System.Windows.Forms.ComboBox();
            this.lblCategory = new System.Windows.Forms.Label();
            this.bsCategories = new System.Windows.Forms.BindingSource(this.components);
            this.tcCosts = new System.Windows.Forms.TabControl();
            this.tpMaterialCost = new System.Windows.Forms.TabPage();
            this.dgvOptSelEcoProps = new System.Windows.Forms.DataGridView();
            this.Option = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpLaborCost = new System.Windows.Forms.TabPage();
            this.dgvMeasSelEcoProps = new System.Windows.Forms.DataGridView();
            this.Measure = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.saveAsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.closeCostSelectorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.settingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnClose = new System.Windows.Forms.Button();
            this.lblLegend = new System.Windows.Forms.Label();
            this.txtSelCost = new System.Windows.Forms.TextBox();
            this.txtUnSelCost = new System.Windows.Forms.TextBox();
            this.txtUnSelLife = new System.Windows.Forms.TextBox();
            this.txtSelLife = new System.Windows.Forms.TextBox();
            this.txtBanner = new System.Windows.Forms.TextBox();
            this.btnHelp = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.bsCategories)).BeginInit();
            this.tcCosts.SuspendLayout();
            this.tpMaterialCost.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptSelEcoProps)).BeginInit();
            this.tpLaborCost.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasSelEcoProps)).BeginInit();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // cbCategories
            // 
            this.cbCategories.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cbCategories.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cbCategories.DropDownHeight = 200;
            this.cbCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbCategories.FormattingEnabled = true;
            this.cbCategories.IntegralHeight = false;
            this.cbCategories.Location = new System.Drawing.Point(77, 72);
            this.cbCategories.Name = "cbCategories";
            this.cbCategories.Size = new System.Drawing.Size(500, 21);
            this.cbCategories.TabIndex = 1;
            this.cbCategories.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.cbCategories_DrawItem);
            this.cbCategories.SelectedIndexChanged += new System.EventHandler(this.cbCategories_SelectedIndexChanged);
            // 
            // lblCategory
            // 
            this.lblCategory.AutoSize = true;
            this.lblCategory.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCategory.Location = new System.Drawing.Point(10, 75);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new System.Drawing.Size(52, 13);
            this.lblCategory.TabIndex = 2;
            this.lblCategory.Text = "Category:";
            // 
            // tcCosts
            // 
            this.tcCosts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tcCosts.Controls.Add(this.tpMaterialCost);
            this.tcCosts.Controls.Add(this.tpLaborCost);
            this.tcCosts.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.tcCosts.Location = new System.Drawing.Point(13, 109);
            this.tcCosts.Name = "tcCosts";
            this.tcCosts.SelectedIndex = 0;
            this.tcCosts.Size = new System.Drawing.Size(843, 396);
            this.tcCosts.TabIndex = 2;
            this.tcCosts.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.tcCosts_DrawItem);
            // 
            // tpMaterialCost
            // 
            this.tpMaterialCost.Controls.Add(this.dgvOptSelEcoProps);
            this.tpMaterialCost.Location = new System.Drawing.Point(4, 22);
            this.tpMaterialCost.Name = "tpMaterialCost";
            this.tpMaterialCost.Padding = new System.Windows.Forms.Padding(3);
            this.tpMaterialCost.Size = new System.Drawing.Size(835, 370);
            this.tpMaterialCost.TabIndex = 0;
            this.tpMaterialCost.Text = "Material Cost";
            this.tpMaterialCost.UseVisualStyleBackColor = true;
            // 
            // dgvOptSelEcoProps
            // 
            this.dgvOptSelEcoProps.AllowUserToAddRows = false;
            this.dgvOptSelEcoProps.AllowUserToDeleteRows = false;
            this.dgvOptSelEcoProps.AllowUserToResizeColumns = false;
            this.dgvOptSelEcoProps.AllowUserToResizeRows = false;
            this.dgvOptSelEcoProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvOptSelEcoProps.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvOptSelEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvOptSelEcoProps.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal;
            this.dgvOptSelEcoProps.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(247)))), ((int)(((byte)(248)))), ((int)(((byte)(250)))));
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvOptSelEcoProps.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvOptSelEcoProps.ColumnHeadersHeight = 18;
            this.dgvOptSelEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Option});
            this.dgvOptSelEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgvOptSelEcoProps.GridColor = System.Drawing.SystemColors.ControlLight;
            this.dgvOptSelEcoProps.Location = new System.Drawing.Point(6, 6);
            this.dgvOptSelEcoProps.Name = "dgvOptSelEcoProps";
            this.dgvOptSelEcoProps.RowHeadersVisible = false;
            this.dgvOptSelEcoProps.RowTemplate.Height = 28;
            this.dgvOptSelEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvOptSelEcoProps.ShowCellErrors = false;
            this.dgvOptSelEcoProps.ShowCellToolTips = false;
            this.dgvOptSelEcoProps.ShowEditingIcon = false;
            this.dgvOptSelEcoProps.ShowRowErrors = false;
            this.dgvOptSelEcoProps.Size = new System.Drawing.Size(823, 358);
            this.dgvOptSelEcoProps.TabIndex = 0;
            this.dgvOptSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvOptSelEcoProps_ColumnHeadersHeightChanged);
            this.dgvOptSelEcoProps.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvOptSelEcoProps_CellMouseDown);
            this.dgvOptSelEcoProps.CellPainting += new System.Windows.Forms.DataGridViewCellPaintingEventHandler(this.dgvOptSelEcoProps_CellPainting);
            this.dgvOptSelEcoProps.ColumnWidthChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.dgvOptSelEcoProps_ColumnWidthChanged);
            this.dgvOptSelEcoProps.Scroll += new System.Windows.Forms.ScrollEventHandler(this.dgvOptSelEcoProps_Scroll);
            this.dgvOptSelEcoProps.Paint += new System.Windows.Forms.PaintEventHandler(this.dgvOptSelEcoProps_Paint);
            // 
            // Option
            // 
            this.Option.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.Option.Frozen = true;
            this.Option.HeaderText = "";
            this.Option.MinimumWidth = 200;
            this.Option.Name = "Option";
            this.Option.ReadOnly = true;
            this.Option.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.Option.Width = 200;
            // 
            // tpLaborCost
            // 
            this.tpLaborCost.Controls.Add(this.dgvMeasSelEcoProps);
            this.tpLaborCost.Location = new System.Drawing.Point(4, 22);
            this.tpLaborCost.Name = "tpLaborCost";
            this.tpLaborCost.Padding = new System.Windows.Forms.Padding(3);
            this.tpLaborCost.Size = new System.Drawing.Size(835, 370);
            this.tpLaborCost.TabIndex = 1;
            this.tpLaborCost.Text = "Labor Cost";
            this.tpLaborCost.UseVisualStyleBackColor = true;
            // 
            // dgvMeasSelEcoProps
            // 
            this.dgvMeasSelEcoProps.AllowUserToAddRows = false;
            this.dgvMeasSelEcoProps.AllowUserToDeleteRows = false;
            this.dgvMeasSelEcoProps.AllowUserToResizeColumns = false;
            this.dgvMeasSelEcoProps.AllowUserToResizeRows = false;
            this.dgvMeasSelEcoProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvMeasSelEcoProps.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvMeasSelEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvMeasSelEcoProps.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal;
            this.dgvMeasSelEcoProps.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(247)))), ((int)(((byte)(248)))), ((int)(((byte)(250)))));
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvMeasSelEcoProps.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dgvMeasSelEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Measure});
            this.dgvMeasSelEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgvMeasSelEcoProps.GridColor = System.Drawing.SystemColors.ControlLight;
            this.dgvMeasSelEcoProps.Location = new System.Drawing.Point(6, 6);
            this.dgvMeasSelEcoProps.Name = "dgvMeasSelEcoProps";
            this.dgvMeasSelEcoProps.RowHeadersVisible = false;
            this.dgvMeasSelEcoProps.RowTemplate.Height = 28;
            this.dgvMeasSelEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvMeasSelEcoProps.ShowCellErrors = false;
            this.dgvMeasSelEcoProps.ShowEditingIcon = false;
            this.dgvMeasSelEcoProps.ShowRowErrors = false;
            this.dgvMeasSelEcoProps.Size = new System.Drawing.Size(823, 358);
            this.dgvMeasSelEcoProps.TabIndex = 0;
            this.dgvMeasSelEcoProps.ColumnHeadersHeightChanged += new System.EventHandler(this.dgvMeasSelEcoProps_ColumnHeadersHeightChanged);
            this.dgvMeasSelEcoProps.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvMeasSelEcoProps_CellMouseDown);
            this.dgvMeasSelEcoProps.CellPainting += new System.Windows.Forms.DataGridViewCellPaintingEventHandler(this.dgvMeasSelEcoProps_CellPainting);
            this.dgvMeasSelEcoProps.ColumnWidthChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.dgvMeasSelEcoProps_ColumnWidthChanged);
            this.dgvMeasSelEcoProps.Scroll += new System.Windows.Forms.ScrollEventHandler(this.dgvMeasSelEcoProps_Scroll);
            this.dgvMeasSelEcoProps.Paint += new System.Windows.Forms.PaintEventHandler(this.dgvMeasSelEcoProps_Paint);
            this.dgvMeasSelEcoProps.Resize += new System.EventHandler(this.dgvMeasSelEcoProps_Resize);
            // 
            // Measure
            // 
            this.Measure.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.Measure.Frozen = true;
            this.Measure.HeaderText = "";
            this.Measure.MinimumWidth = 200;
            this.Measure.Name = "Measure";
            this.Measure.ReadOnly = true;
            this.Measure.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.Measure.Width = 200;
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.saveToolStripMenuItem,
            this.toolsToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(867, 24);
            this.menuStrip1.TabIndex = 4;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.saveToolStripMenuItem1,
            this.saveAsToolStripMenuItem,
            this.loadToolStripMenuItem,
            this.deleteToolStripMenuItem,
            this.toolStripSeparator1,
            this.closeCostSelectorToolStripMenuItem});
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Size = new System.Drawing.Size(79, 20);
            this.saveToolStripMenuItem.Text = "Cost Group";
            // 
            // saveToolStripMenuItem1
            // 
            this.saveToolStripMenuItem1.Name = "saveToolStripMenuItem1";
            this.saveToolStripMenuItem1.Size = new System.Drawing.Size(175, 22);
            this.saveToolStripMenuItem1.Text = "&Save";
            this.saveToolStripMenuItem1.Click += new System.EventHandler(this.saveToolStripMenuItem1_Click);
            // 
            // saveAsToolStripMenuItem
            // 
            this.saveAsToolStripMenuItem.Name = "saveAsToolStripMenuItem";
            this.saveAsToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.saveAsToolStripMenuItem.Text = "Save &As...";
            this.saveAsToolStripMenuItem.Click += new System.EventHandler(this.saveAsToolStripMenuItem_Click);
            // 
            // loadToolStripMenuItem
            // 
            this.loadToolStripMenuItem.Name = "loadToolStripMenuItem";
            this.loadToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.loadToolStripMenuItem.Text = "&Load...";
            this.loadToolStripMenuItem.Click += new System.EventHandler(this.loadToolStripMenuItem_Click);
            // 
            // deleteToolStripMenuItem
            // 
            this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            this.deleteToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.deleteToolStripMenuItem.Text = "&Delete...";
            this.deleteToolStripMenuItem.Click += new System.EventHandler(this.deleteToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(172, 6);
            // 
            // closeCostSelectorToolStripMenuItem
            // 
            this.closeCostSelectorToolStripMenuItem.Name = "closeCostSelectorToolStripMenuItem";
            this.closeCostSelectorToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.closeCostSelectorToolStripMenuItem.Text = "&Close Cost Selector";
            this.closeCostSelectorToolStripMenuItem.Click += new System.EventHandler(this.closeCostSelectorToolStripMenuItem_Click);
            // 
            // toolsToolStripMenuItem
            // 
            this.toolsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.settingsToolStripMenuItem});
            this.toolsToolStripMenuItem.Name = "toolsToolStripMenuItem";
            this.toolsToolStripMenuItem.Size = new System.Drawing.Size(48, 20);
            this.toolsToolStripMenuItem.Text = "Tools";
            // 
            // settingsToolStripMenuItem
            // 
            this.settingsToolStripMenuItem.Name = "settingsToolStripMenuItem";
            this.settingsToolStripMenuItem.Size = new System.Drawing.Size(125, 22);
            this.settingsToolStripMenuItem.Text = "Settings...";
            this.settingsToolStripMenuItem.Click += new System.EventHandler(this.settingsToolStripMenuItem_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClose.Location = new System.Drawing.Point(791, 511);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(64, 29);
            this.btnClose.TabIndex = 6;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lblLegend
            // 
            this.lblLegend.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblLegend.AutoSize = true;
            this.lblLegend.Location = new System.Drawing.Point(594, 75);
            this.lblLegend.Name = "lblLegend";
            this.lblLegend.Size = new System.Drawing.Size(46, 13);
            this.lblLegend.TabIndex = 20;
            this.lblLegend.Text = "Legend:";
            // 
            // txtSelCost
            // 
            this.txtSelCost.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSelCost.BackColor = System.Drawing.Color.LimeGreen;
            this.txtSelCost.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.txtSelCost.Location = new System.Drawing.Point(646, 61);
            this.txtSelCost.Multiline = true;
            this.txtSelCost.Name = "txtSelCost";
            this.txtSelCost.ReadOnly = true;
            this.txtSelCost.Size = new System.Drawing.Size(100, 19);
            this.txtSelCost.TabIndex = 7;
            this.txtSelCost.TabStop = false;
            this.txtSelCost.Text = "Selected Cost";
            this.txtSelCost.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtUnSelCost
            // 
            this.txtUnSelCost.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUnSelCost.BackColor = System.Drawing.Color.LightGreen;
            this.txtUnSelCost.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.txtUnSelCost.Location = new System.Drawing.Point(747, 61);
            this.txtUnSelCost.Multiline = true;
            this.txtUnSelCost.Name = "txtUnSelCost";
            this.txtUnSelCost.ReadOnly = true;
            this.txtUnSelCost.Size = new System.Drawing.Size(105, 19);
            this.txtUnSelCost.TabIndex = 8;
            this.txtUnSelCost.TabStop = false;
            this.txtUnSelCost.Text = "Unselected Cost";
            this.txtUnSelCost.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtUnSelLife
            // 
            this.txtUnSelLife.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUnSelLife.BackColor = System.Drawing.Color.Moccasin;
            this.txtUnSelLife.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.txtUnSelLife.Location = new System.Drawing.Point(747, 85);
            this.txtUnSelLife.Multiline = true;
            this.txtUnSelLife.Name = "txtUnSelLife";
            this.txtUnSelLife.ReadOnly = true;
            this.txtUnSelLife.Size = new System.Drawing.Size(105, 18);
            this.txtUnSelLife.TabIndex = 10;
            this.txtUnSelLife.TabStop = false;
            this.txtUnSelLife.Text = "Unselected Lifetime";
            this.txtUnSelLife.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtSelLife
            // 
            this.txtSelLife.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSelLife.BackColor = System.Drawing.Color.Orange;
            this.txtSelLife.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.txtSelLife.Location = new System.Drawing.Point(646, 85);
            this.txtSelLife.Multiline = true;
            this.txtSelLife.Name = "txtSelLife";
            this.txtSelLife.ReadOnly = true;
            this.txtSelLife.Size = new System.Drawing.Size(100, 18);
            this.txtSelLife.TabIndex = 9;
            this.txtSelLife.TabStop = false;
            this.txtSelLife.Text = "Selected Lifetime";
            this.txtSelLife.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // txtBanner
            // 
            this.txtBanner.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBanner.BackColor = System.Drawing.SystemColors.Info;
            this.txtBanner.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtBanner.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtBanner.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtBanner.Location = new System.Drawing.Point(0, 27);
            this.txtBanner.Multiline = true;
            this.txtBanner.Name = "txtBanner";
            this.txtBanner.ReadOnly = true;
            this.txtBanner.Size = new System.Drawing.Size(867, 24);
            this.txtBanner.TabIndex = 12;
            this.txtBanner.TabStop = false;
            this.txtBanner.Text = "This cost group is referenced by a case with output. Costs used in the output are read only (grayed out).";
            this.txtBanner.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Location = new System.Drawing.Point(12, 511);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(64, 29);
            this.btnHelp.TabIndex = 6;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // CostSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(867, 548);
            this.Controls.Add(this.txtBanner);
            this.Controls.Add(this.txtUnSelLife);
            this.Controls.Add(this.txtSelLife);
            this.Controls.Add(this.txtUnSelCost);
            this.Controls.Add(this.txtSelCost);
            this.Controls.Add(this.lblLegend);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.tcCosts);
            this.Controls.Add(this.lblCategory);
            this.Controls.Add(this.cbCategories);
            this.Controls.Add(this.menuStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(698, 494);
            this.Name = "CostSelector";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Cost Selector";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CostSelector_FormClosing);
            this.Load += new System.EventHandler(this.CostSelector_Load);
            ((System.ComponentModel.ISupportInitialize)(this.bsCategories)).EndInit();
            this.tcCosts.ResumeLayout(false);
            this.tpMaterialCost.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptSelEcoProps)).EndInit();
            this.tpLaborCost.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasSelEcoProps)).EndInit();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
