/*
 * Keeps a named group of selected economic properties, split into those that belong to an option
 * and those that belong to a measure, and writes the group and its selections to the local library
 * and project SQLite databases. Callers change selections through SelectEconomicProperty, which
 * sets AreSelectionsDirty. For an existing group, SaveSelections compares the working dictionaries
 * with the snapshots taken by SaveOriginalSelections to find additions and removals. It then saves
 * the group row, repoints project and case references from an old ID, and writes the selection
 * rows. At the end it retakes the snapshot and clears the dirty flag, so the next save compares
 * against what was just written; RestoreOriginalSelections rolls the working dictionaries back to
 * that snapshot.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace MELTEBEX.BEopt.ObjLibCS {
    public class EconomicPropertySelectionGroup : MELTEBEX.BEopt.BEoptCommon.DBLibrarySharedObject {
        #region Local fields
        /// <summary>
        /// Passed to the base constructor together with the group's ID.
        /// </summary>
        private const string _tableName = "EconomicPropertySelectionGroup";
        private string _name;
        /// <summary>
        /// Keyed by the property's ID in string form, the same key that SelectEconomicProperty uses
        /// for adds and removes.
        /// </summary>
        private IDictionary<string, EconomicProperty> _selectedOptionEconomicProperties = new Dictionary<string, EconomicProperty>();
        private IDictionary<string, EconomicProperty> _selectedMeasureEconomicProperties = new Dictionary<string, EconomicProperty>();
        /// <summary>
        /// These snapshots stay null until SaveOriginalSelections runs, and SaveSelections reads
        /// them when it works out the changes for an existing group, so they must be taken before
        /// an existing group's edited selections are saved.
        /// </summary>
        private IDictionary<string, EconomicProperty> _originalSelectedOptionEconomicProperties;
        private IDictionary<string, EconomicProperty> _originalSelectedMeasureEconomicProperties;

        /// <summary>
        /// SelectEconomicProperty sets this on every deselect, but on a select only when the key
        /// was absent. SaveSelections clears it once it has written everything.
        /// </summary>
        public bool AreSelectionsDirty { get; set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Assigns the field directly, so building a group does not go through the Name setter's
        /// dirty marking.
        /// </summary>
        public EconomicPropertySelectionGroup(Guid id, string name) : base(id, EconomicPropertySelectionGroup._tableName) { _name = name; }
        #endregion

        public override string ToString() { return "(" + this.Name + ")"; }

        #region Properties
        /// <summary>
        /// Renaming marks the group dirty only when it is neither new nor deleted; the new name is
        /// stored in every case.
        /// </summary>
        public string Name { get { return _name; } set { if (!this.IsNew && !this.IsDeleted) { this.IsDirty = true; }; _name = value; } }
        /// <summary>
        /// Returns the live dictionary, so a caller who edits it directly bypasses
        /// AreSelectionsDirty. After RestoreOriginalSelections this returns a different instance,
        /// so any reference held from before no longer reflects the group.
        /// </summary>
        public IDictionary<string, EconomicProperty> SelectedOptionEconomicProperties { get { return this._selectedOptionEconomicProperties; } }
        public IDictionary<string, EconomicProperty> SelectedMeasureEconomicProperties { get { return this._selectedMeasureEconomicProperties; } }
        public bool IsInCaseWithOutput {
            // True when at least one project case that has output points at this exact instance.
            // The object cast makes this a reference comparison, not a comparison of IDs.
            get { if (BEoptProject.Cases.Where(c => c.HasOutput && ((object)c.EconomicPropertySelectionGroup == this)).Select(c => c.ID).Count() > 0) { return true; } else { return false; } }
        }
        #endregion

        #region Methods
        /// <summary>
        /// DeSelect true removes the property from the dictionary that matches its ParentPropType
        /// and always flags the selections dirty, even when nothing was removed. A property whose
        /// type is neither Option nor Measure changes no dictionary on select.
        /// </summary>
        public void SelectEconomicProperty(EconomicProperty prop, bool DeSelect) {
            if (DeSelect) {
                if (prop.ParentPropType == ParentPropertyType.Option) { this.SelectedOptionEconomicProperties.Remove(prop.ID.ToString()); }
                if (prop.ParentPropType == ParentPropertyType.Measure) { this.SelectedMeasureEconomicProperties.Remove(prop.ID.ToString()); }
                this.AreSelectionsDirty = true;
            }
            else {
                if (prop.ParentPropType == ParentPropertyType.Option) {
                    // The key check stops Dictionary.Add from throwing on a repeat select and
                    // keeps a no-op select from marking the group dirty.
                    if (!this.SelectedOptionEconomicProperties.ContainsKey(prop.ID.ToString())) { this.SelectedOptionEconomicProperties.Add(prop.ID.ToString(), prop); this.AreSelectionsDirty = true; }
                    //No ELSE needed, as option may be selected.
                }

                if (prop.ParentPropType == ParentPropertyType.Measure) {
                    if (!this.SelectedMeasureEconomicProperties.ContainsKey(prop.ID.ToString())) { this.SelectedMeasureEconomicProperties.Add(prop.ID.ToString(), prop); this.AreSelectionsDirty = true; }
                    //No ELSE needed, as measure may be selected.
                }
            }
        }
        /// <summary>
        /// The copy gets Guid.Empty as its ID and the same key/value pairs, so both groups share
        /// the same EconomicProperty objects. Its dirty flag starts false and it has no snapshot.
        /// </summary>
        public EconomicPropertySelectionGroup DeepCopy(string NewName) {
            var NewEPG = new EconomicPropertySelectionGroup(Guid.Empty, NewName);
            foreach (KeyValuePair<string, EconomicProperty> kvp in this.SelectedOptionEconomicProperties) { NewEPG.SelectedOptionEconomicProperties.Add(kvp); }
            foreach (KeyValuePair<string, EconomicProperty> kvp in this.SelectedMeasureEconomicProperties) { NewEPG.SelectedMeasureEconomicProperties.Add(kvp); }
            return NewEPG;
        }
        public void Save() {
            // Read before the base save, so removal from the project list follows the state the
            // group had when the save began.
            bool deleted = this.IsDeleted;
            // The group name is the only column value passed to the base save.
            base.Save(new List<Tuple<string, string>>() { Tuple.Create("EconomicPropertySelectionGroupName", this._name) });
            // Remove from project
            if (deleted) { BEoptProject.EconomicPropertySelectionGroups.Remove(this); }
        }
        /// <summary>
        /// When OldID is not Guid.Empty, project rows and case rows that refer to OldID are
        /// repointed to this group's current ID.
        /// </summary>
        public void SaveSelections(Guid OldID) {
            // Both flags are captured before this.Save() runs further down, and the later database
            // steps rely on these captured values rather than the live properties.
            bool deleted = this.IsDeleted;
            bool newGroup = this.IsNew;
            var Parameters = new List<System.Data.SQLite.SQLiteParameter>();
            // Additions and removals are collected separately for options and measures, because
            // each TempSelection carries either the OptionId or the MeasureId.
            IList<TempSelection> NewOptionSelections = new List<TempSelection>(), NewMeasureSelections = new List<TempSelection>(), DelOptionSelections = new List<TempSelection>(), DelMeasureSelections = new List<TempSelection>();
            string qry = String.Empty;
#region Track selected/deselected economic properties
            if (this.AreSelectionsDirty) {
                // For a new group, everything currently selected counts as an addition and nothing
                // counts as a removal. A deleted group that is not new records no changes at all.
                if (this.IsNew) {
                    // Selections are new for new group - Select all selected properties
                    foreach (KeyValuePair<string, EconomicProperty> p in this.SelectedOptionEconomicProperties) { NewOptionSelections.Add(new TempSelection(p.Value.ID, this.ID, p.Value.OptionId, p.Value.IsInLibrary, p.Value.IsInProject)); }
                    foreach (KeyValuePair<string, EconomicProperty> p in this.SelectedMeasureEconomicProperties) { NewMeasureSelections.Add(new TempSelection(p.Value.ID, this.ID, p.Value.MeasureId, p.Value.IsInLibrary, p.Value.IsInProject)); }
                }
                else {
                    //Editing - determine difference from original set of selections
                    if (!this.IsDeleted) {
                        IList<string> IDs;
                        //Find newly selected options
                        IDs = this.SelectedOptionEconomicProperties.Select(ep => ep.Key).Except(this._originalSelectedOptionEconomicProperties.Select(sp => sp.Key)).ToList();
                        // Pairs every current property with every new ID and keeps the pairs whose
                        // ID string matches, which recovers the EconomicProperty objects for the
                        // new keys. The work grows with the dictionary size times the number of
                        // new IDs.
                        var saved = this.SelectedOptionEconomicProperties.Values.SelectMany(sp => IDs, (sp, id) => new { sp = sp, id = id }).Where(a => a.sp.ID.ToString() == a.id).Select(a => a.sp).ToList();
                        foreach (EconomicProperty p in saved) { NewOptionSelections.Add(new TempSelection(p.ID, this.ID, p.OptionId, p.IsInLibrary, p.IsInProject)); }
                        //Find newly selected measures
                        IDs = this.SelectedMeasureEconomicProperties.Select(ep => ep.Key).Except(this._originalSelectedMeasureEconomicProperties.Select(sp => sp.Key)).ToList();
                        saved = this.SelectedMeasureEconomicProperties.Values.SelectMany(sp => IDs, (sp, id) => new { sp = sp, id = id }).Where(a => a.sp.ID.ToString() == a.id).Select(a => a.sp).ToList();
                        foreach (EconomicProperty p in saved) { NewMeasureSelections.Add(new TempSelection(p.ID, this.ID, p.MeasureId, p.IsInLibrary, p.IsInProject)); }
                        //Find deleted options
                        IDs = this._originalSelectedOptionEconomicProperties.Select(sp => sp.Key).Except(this.SelectedOptionEconomicProperties.Select(ep => ep.Key)).ToList();
                        // Removed properties are taken from the original dictionary, because they
                        // are no longer in the working one.
                        saved = this._originalSelectedOptionEconomicProperties.Values.SelectMany(sp => IDs, (sp, id) => new { sp = sp, id = id }).Where(a => a.sp.ID.ToString() == a.id).Select(a => a.sp).ToList();
                        foreach (EconomicProperty p in saved) { DelOptionSelections.Add(new TempSelection(p.ID, this.ID, p.OptionId, p.IsInLibrary, p.IsInProject)); }
                        //Find deleted measures
                        IDs = this._originalSelectedMeasureEconomicProperties.Select(sp => sp.Key).Except(this.SelectedMeasureEconomicProperties.Select(ep => ep.Key)).ToList();
                        saved = this._originalSelectedMeasureEconomicProperties.Values.SelectMany(sp => IDs, (sp, id) => new { sp = sp, id = id }).Where(a => a.sp.ID.ToString() == a.id).Select(a => a.sp).ToList();
                        foreach (EconomicProperty p in saved) { DelMeasureSelections.Add(new TempSelection(p.ID, this.ID, p.MeasureId, p.IsInLibrary, p.IsInProject)); }
                    }
                }
			}
#endregion
            // Save the group first
            this.Save();
#region Update references
            // This single shared project command is reused for both updates, so its text and
            // parameters are reset before each execution.
            System.Data.SQLite.SQLiteCommand cmd = MELTEBEX.BEopt.BEoptCommon.DBManagement.ProjectDBCommand;
            // Update any references to this group in the project database
            if (OldID != Guid.Empty) {
                Parameters.Clear();
                Parameters.Add(new System.Data.SQLite.SQLiteParameter("@NewGroup", this.ID.ToString()));
                Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OldGroup", OldID.ToString()));

                // Moves the project's default selection group reference from the old ID to this
                // group.
                cmd.CommandText = "UPDATE BEoptProject SET DefaultSelectionGroupGUID = @NewGroup WHERE DefaultSelectionGroupGUID = @OldGroup;";
                cmd.Parameters.Clear();
                cmd.Parameters.AddRange(Parameters.ToArray());
                cmd.ExecuteNonQuery();
                Parameters.Clear();
                Parameters.Add(new System.Data.SQLite.SQLiteParameter("@NewGroup", this.ID.ToString()));
                Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OldGroup", OldID.ToString()));
                // Moves every case that used the old group ID to this group.
                cmd.CommandText = "UPDATE BEoptCase SET EconomicPropertySelectionGroupGUID = @NewGroup WHERE EconomicPropertySelectionGroupGUID = @OldGroup;";
                cmd.Parameters.Clear();
                cmd.Parameters.AddRange(Parameters.ToArray());
                cmd.ExecuteNonQuery();
            }
#endregion
#region Save Selections to DBs
            // Uses the deleted flag captured before the group save. Changes go to the library
            // database first and the project database second, and each call keeps only the
            // selections flagged as present in that database.
            if (!deleted && this.AreSelectionsDirty) {
                //Update the selections after the group and properties/options have been created in the proper library and/or project.
                SaveSelectionsToDB(MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand, Parameters, DelOptionSelections, DelMeasureSelections, NewOptionSelections, NewMeasureSelections, newGroup);
                SaveSelectionsToDB(MELTEBEX.BEopt.BEoptCommon.DBManagement.ProjectDBCommand, Parameters, DelOptionSelections, DelMeasureSelections, NewOptionSelections, NewMeasureSelections, newGroup);
            }
#endregion
#region Save Selected but Not-Yet-Saved Properties to DBs
            // Inserts the link only if the group has no selected property with the same option and
            // economic property type, and only if the property row exists in this database. The
            // result is at most one property per option and type in a group.
            qry = "INSERT INTO EconomicPropertySelection (EconomicPropertySelectionGroupGUID, EconomicPropertyGUID) SELECT @GroupID, @PropertyID WHERE NOT EXISTS (SELECT * FROM EconomicPropertySelection s JOIN EconomicProperty p ON s.EconomicPropertyGUID = p.EconomicPropertyGUID WHERE p.OptionGUID = @OptionID AND p.EconomicPropertyTypeID = @TypeID AND s.EconomicPropertySelectionGroupGUID = @GroupID) AND EXISTS (SELECT * FROM EconomicProperty WHERE EconomicPropertyGUID = @PropertyID)";
            Parameters.Clear();
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@GroupID", this.ID.ToString()));
            // These are placeholders whose values are set for each property. The loops address
            // them by position: 1 is PropertyID, 2 is TypeID, 3 is OptionID.
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@PropertyID"));
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@TypeID"));
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OptionID"));
            // Only properties flagged for the library database are written, and each flag is reset
            // after its insert so the next save does not write it again. ToList fixes the set
            // before the loop changes the flags.
            foreach (EconomicProperty p in this.SelectedOptionEconomicProperties.Where(s => s.Value.SelectInLibraryDB).Select(s => s.Value).ToList()) {
                Parameters[1].Value = p.ID;
                Parameters[2].Value = p.EconomicPropertyTypeId;
                Parameters[3].Value = p.OptionId;
                MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand, Parameters, qry);
                p.SelectInLibraryDB = false;
            }
            // Same pass against the project database, driven by the separate SelectInProjectDB
            // flag.
            foreach (EconomicProperty p in this.SelectedOptionEconomicProperties.Where(s => s.Value.SelectInProjectDB).Select(s => s.Value).ToList()) {
                Parameters[1].Value = p.ID;
                Parameters[2].Value = p.EconomicPropertyTypeId;
                Parameters[3].Value = p.OptionId;
                MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(MELTEBEX.BEopt.BEoptCommon.DBManagement.ProjectDBCommand, Parameters, qry);
                p.SelectInProjectDB = false;
            }
            // The measure version of the query, with the same rule keyed on MeasureGUID instead of
            // OptionGUID.
            qry = "INSERT INTO EconomicPropertySelection (EconomicPropertySelectionGroupGUID, EconomicPropertyGUID) SELECT @GroupID, @PropertyID WHERE NOT EXISTS (SELECT * FROM EconomicPropertySelection s JOIN EconomicProperty p ON s.EconomicPropertyGUID = p.EconomicPropertyGUID WHERE p.MeasureGUID = @MeasureID AND p.EconomicPropertyTypeID = @TypeID AND s.EconomicPropertySelectionGroupGUID = @GroupID) AND EXISTS (SELECT * FROM EconomicProperty WHERE EconomicPropertyGUID = @PropertyID)";
            Parameters.Clear();
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@GroupID", this.ID.ToString()));
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@PropertyID"));
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@TypeID"));
            Parameters.Add(new System.Data.SQLite.SQLiteParameter("@MeasureID"));
            foreach (EconomicProperty p in this.SelectedMeasureEconomicProperties.Where(s => s.Value.SelectInLibraryDB).Select(s => s.Value).ToList()) {
                Parameters[1].Value = p.ID;
                Parameters[2].Value = p.EconomicPropertyTypeId;
                Parameters[3].Value = p.MeasureId;
                MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand, Parameters, qry);
                p.SelectInLibraryDB = false;
            }
            foreach (EconomicProperty p in this.SelectedMeasureEconomicProperties.Where(s => s.Value.SelectInProjectDB).Select(s => s.Value).ToList()) {
                Parameters[1].Value = p.ID;
                Parameters[2].Value = p.EconomicPropertyTypeId;
                Parameters[3].Value = p.MeasureId;
                MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(MELTEBEX.BEopt.BEoptCommon.DBManagement.ProjectDBCommand, Parameters, qry);
                p.SelectInProjectDB = false;
            }
#endregion
            // The snapshot is retaken so the next save compares against this saved state.
            this.SaveOriginalSelections();
            this.AreSelectionsDirty = false;
        }
        /// <summary>
        /// Reuses and clears the caller's parameter list. The target database is chosen by
        /// reference equality of cmd with LocalLibraryDBCommand: the library filters on
        /// IsInLibrary, and any other command filters on IsInProject. When NewFlag is true the
        /// deletes are skipped, since a new group has no earlier rows.
        /// </summary>
        private void SaveSelectionsToDB(System.Data.SQLite.SQLiteCommand cmd, IList<System.Data.SQLite.SQLiteParameter> parameters, IList<TempSelection> DeletedOptionSelections, IList<TempSelection> DeletedMeasureSelections, IList<TempSelection> NewOptionSelections, IList<TempSelection> NewMeasureSelections, bool NewFlag) {
            string qry = String.Empty;
            IList<TempSelection> Selections = new List<TempSelection>(), Selections2 = new List<TempSelection>();
            parameters.Clear();
            parameters.Add(new System.Data.SQLite.SQLiteParameter("@PropertyID"));
            // Position 0 is the property ID, which changes for each row, and position 1 is this
            // group's ID, which stays fixed.
            parameters.Add(new System.Data.SQLite.SQLiteParameter("@GroupID", this.ID.ToString()));
            if (!NewFlag) {
                Selections = DeletedOptionSelections.Where(s => cmd == MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand ? s.IsInLibrary : s.IsInProject).ToList();
                Selections2 = DeletedMeasureSelections.Where(s => cmd == MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand ? s.IsInLibrary : s.IsInProject).ToList();
                qry = "DELETE FROM EconomicPropertySelection WHERE EconomicPropertyGUID = @PropertyID AND EconomicPropertySelectionGroupGUID = @GroupID";
                foreach (TempSelection s in Selections) {
                    parameters[0].Value = s.PropertyID.ToString(); MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(cmd, parameters, qry);
                }
                foreach (TempSelection s in Selections2) {
                    parameters[0].Value = s.PropertyID.ToString(); MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(cmd, parameters, qry);
                }
            }
            Selections = NewOptionSelections.Where(s => cmd == MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand ? s.IsInLibrary : s.IsInProject).ToList();
            Selections2 = NewMeasureSelections.Where(s => cmd == MELTEBEX.BEopt.BEoptCommon.DBManagement.LocalLibraryDBCommand ? s.IsInLibrary : s.IsInProject).ToList();
            // The NOT EXISTS guard turns a repeat insert into a no-op. The EXISTS guard skips any
            // property that has no row in this database.
            qry = "INSERT INTO EconomicPropertySelection (EconomicPropertySelectionGroupGUID, EconomicPropertyGUID) SELECT @GroupID, @PropertyID WHERE NOT EXISTS (SELECT * FROM EconomicPropertySelection WHERE EconomicPropertyGUID = @PropertyID AND EconomicPropertySelectionGroupGUID = @GroupID) AND EXISTS (SELECT * FROM EconomicProperty WHERE EconomicPropertyGUID = @PropertyID)";
            foreach (TempSelection s in Selections) {
                parameters[0].Value = s.PropertyID.ToString(); MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(cmd, parameters, qry);
            }
            foreach (TempSelection s in Selections2) {
                parameters[0].Value = s.PropertyID.ToString(); MELTEBEX.BEopt.BEoptCommon.DBManagement.SaveObject(cmd, parameters, qry);
            }
        }
        /// <summary>
        /// Copies the dictionaries so that later edits to the working sets leave the snapshot
        /// unchanged. The EconomicProperty objects themselves are shared between the two.
        /// </summary>
        public void SaveOriginalSelections() {
            this._originalSelectedOptionEconomicProperties = new Dictionary<string, EconomicProperty>(this._selectedOptionEconomicProperties);
            this._originalSelectedMeasureEconomicProperties = new Dictionary<string, EconomicProperty>(this._selectedMeasureEconomicProperties);
        }
        /// <summary>
        /// Replaces the working dictionaries with fresh copies of the snapshot. The Dictionary copy
        /// constructor throws if SaveOriginalSelections was never called.
        /// </summary>
        public void RestoreOriginalSelections() {
            this._selectedOptionEconomicProperties = new Dictionary<string, EconomicProperty>(this._originalSelectedOptionEconomicProperties);
            this._selectedMeasureEconomicProperties = new Dictionary<string, EconomicProperty>(this._originalSelectedMeasureEconomicProperties);
        }
#endregion
    }
}
