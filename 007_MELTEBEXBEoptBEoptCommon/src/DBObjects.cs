/*
 * Gives database-backed objects change tracking and a generic Save that turns the New, Dirty and
 * Deleted flags into one INSERT, UPDATE or DELETE. The statement text and parameters come from a
 * cached schema chosen by which shared SQLite command is passed in. Derived classes supply the
 * key: project objects use an integer ID that becomes the generated rowid after an insert, and
 * library objects use a Guid. Library objects are written to the local library database, the
 * project database, or both. The shared variant saves to both with the same flags, and the
 * isolated variant adds or removes the row in each database as its SaveTo flags require.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public abstract class DBObject : BEoptEvent
    {
        public static int ReusedRefValuesID = -2;

        #region Properties
        /// <summary>
        /// Key into the cached schema dictionary; it stays null for temporary objects because the
        /// constructor returns before setting it.
        /// </summary>
        private string TableName { get; set; }

        private bool _isNew;
        private bool _isDirty;
        private bool _isTemporary;
        private bool _isDeleted;
        #endregion

        #region Methods
        /// <summary>
        /// Temporary objects skip the table-name check and keep every flag false; other objects
        /// need a table name, start neither dirty nor deleted, and take IsNew from the caller.
        /// </summary>
        public DBObject(bool isNew, string tableName, bool isTemporary = false)
        {
            _isTemporary = isTemporary;
            if (_isTemporary) { return; };
            if (string.IsNullOrEmpty(tableName)) { throw new Exception("The tableName does not have a value, so the object can't be created."); };
            _isNew = isNew;
            _isDirty = false;
            IsDeleted = false;
            TableName = tableName;
        }
        /// <summary>
        /// Setting IsNew or IsDirty to true marks the whole project dirty, and setting false never
        /// clears that mark; writes are ignored for temporary objects.
        /// </summary>
        public bool IsNew
        {
            get { return _isNew; }
            set
            {
                if (_isTemporary) { return; }
                _isNew = value;
                if (value)
                {
                    ApplicationInfo.IsProjectDirty = true;
                }
            }
        }
        public bool IsDirty
        {
            get { return _isDirty; }
            set
            {
                if (_isTemporary) { return; }
                _isDirty = value;
                if (value)
                {
                    ApplicationInfo.IsProjectDirty = true;
                }
            }
        }
        /// <summary>
        /// Unlike IsNew and IsDirty, this setter does not check _isTemporary.
        /// </summary>
        public bool IsDeleted
        {
            get { return _isDeleted; }
            set
            {
                _isDeleted = value;
                if (value)
                {
                    ApplicationInfo.IsProjectDirty = true;
                }
            }
        }
        public bool IsTemporary
        {
            get { return _isTemporary; }
            set { _isTemporary = value; }
        }
        /// <summary>
        /// Marks the object for insertion on the next Save and clears the dirty and deleted flags;
        /// it does nothing for temporary objects.
        /// </summary>
        public void FlagAsNew()
        {
            if (_isTemporary) { return; }
            _isNew = true;
            _isDirty = false;
            IsDeleted = false;
        }
        /// <summary>
        /// Clears all three flags without touching the project-dirty mark, and does so for
        /// temporary objects too.
        /// </summary>
        public void ResetState()
        {
            _isNew = false;
            _isDirty = false;
            IsDeleted = false;
        }

        /// <summary>
        /// Writes the pending change through cmd and returns the new rowid after an insert into an
        /// auto-number table, otherwise 0. It returns 0 without touching the database for temporary
        /// objects or when nothing is pending, including an object that is both new and deleted.
        /// IDs and NewIDs map a key column name to its value, with "" as the fallback for any key
        /// column.
        /// </summary>
        protected int Save(SQLiteCommand cmd, IList<Tuple<string, string>> saveParams, IDictionary<string, string> IDs, IDictionary<string, string> NewIDs, bool SupressDeletedRowsCheck = false)
        {
            int recsAffected = 0;
            int insertedRowID = 0;
            bool foundColumn = false;
            string sqlText = string.Empty;
            IList<SQLiteParameter> sqlParams = new List<SQLiteParameter>();
            IDictionary<string, SQLTableInf> currentVersionDBInfo = null;
            // Values equal to the empty Guid's text are stored as NULL, the same as null or empty
            // strings.
            string nullText = Guid.Empty.ToString();

            if (_isTemporary) { return 0; }

            // The command is matched by reference against the three shared commands, and its
            // schema is loaded the first time that cache is empty; the project schema is read
            // through EmptyProjectDBCommand, and any other command throws.
            if (cmd == DBManagement.ProjectDBCommand)
            {
                if (DBManagement.CurrentVersionProjectDBInfo.Count == 0) { DBManagement.CurrentVersionProjectDBInfo = DBManagement.GetDBSchema(DBManagement.EmptyProjectDBCommand); };
                currentVersionDBInfo = DBManagement.CurrentVersionProjectDBInfo;
            }
            else if (cmd == DBManagement.LocalLibraryDBCommand)
            {
                if (DBManagement.CurrentVersionLibraryDBInfo.Count == 0) { DBManagement.CurrentVersionLibraryDBInfo = DBManagement.GetDBSchema(DBManagement.LocalLibraryDBCommand); };
                currentVersionDBInfo = DBManagement.CurrentVersionLibraryDBInfo;
            }
            else if (cmd == DBManagement.OutputTempDBCommand)
            {
                if (DBManagement.CurrentVersionOutputDBInfo.Count == 0) { DBManagement.CurrentVersionOutputDBInfo = DBManagement.GetDBSchema(DBManagement.OutputTempDBCommand); };
                currentVersionDBInfo = DBManagement.CurrentVersionOutputDBInfo;
            }
            else { throw new Exception("Invalid SQLiteCommand object passed as 'cmd' parameter of Save() method."); };

            if (IsNew && !IsDeleted)
            {
                sqlText = currentVersionDBInfo[TableName].InsertSQL;
                // These parameter objects belong to the cached schema and are reused on every
                // call, so every parameter is given a Value below before it is used.
                sqlParams = currentVersionDBInfo[TableName].InsertParams;
            }
            else if (IsDirty && !IsNew && !IsDeleted)
            {
                // A non-empty NewIDs chooses the update statement that also moves the key columns
                // to new values.
                if (NewIDs.Count == 0)
                {
                    sqlText = currentVersionDBInfo[TableName].UpdateSQL;
                    sqlParams = currentVersionDBInfo[TableName].UpdateParams;
                }
                else
                {
                    sqlText = currentVersionDBInfo[TableName].UpdateWithNewIDSQL;
                    sqlParams = currentVersionDBInfo[TableName].UpdateWithNewIDParams;
                }
            }
            else if (IsDeleted && !IsNew)
            {
                sqlText = currentVersionDBInfo[TableName].DeleteSQL;
                sqlParams = currentVersionDBInfo[TableName].DeleteParams;
            }

            // Return if no modifications are needed
            if (string.IsNullOrEmpty(sqlText)) { return 0; }
            if ((sqlParams == null) || (saveParams == null) || (cmd == null))
            { throw new Exception("Invalid parameters passed to Save() method or there are no SQLparameters defined for this object."); }

            // Throw an exception if an invalid parameter is passed
            foreach (var saveParam in saveParams)
            {
                // Column names are matched exactly with case-sensitive string equality.
                foundColumn = false;
                foreach (var c in currentVersionDBInfo[TableName].Columns)
                { if (c.Name == saveParam.Item1) { foundColumn = true; break; }; }
                if (!foundColumn)
                { throw new Exception("The passed parameter '" + saveParam.Item1 + "' is not a valid column name in table '" + TableName + "'."); };
            }
            // Throw an exception if necessary parameters are not passed
            foreach (var c in currentVersionDBInfo[TableName].Columns)
            {
                // Only NOT NULL columns with no default that are not key columns must be supplied;
                // key values come from IDs instead.
                if (c.IsNotNullable && string.IsNullOrEmpty(c.Default) && (!c.IsPrimaryKeyCol))
                {
                    foundColumn = false;
                    foreach (var saveParam in saveParams)
                    {
                        if (c.Name == saveParam.Item1) { foundColumn = true; break; }
                    }
                    if (!foundColumn)
                    { throw new Exception("No parameter was passed for non-nullable, non-defaulted column '" + c.Name + "' in table '" + TableName + "'."); };
                }
            }

            // Fill sql parameters
            cmd.CommandText = sqlText;
            // Clearing first stops parameters left from the previous call from staying on the
            // shared command.
            cmd.Parameters.Clear();
            // For a key column "ID" these lists hold "@NewID" and "@ID".
            IList<string> newColumnNames = new List<string>(currentVersionDBInfo[TableName].PrimaryKeyColumnNames.Select(cn => "@New" + cn));
            IList<string> columnNames = new List<string>(currentVersionDBInfo[TableName].PrimaryKeyColumnNames.Select(cn => "@" + cn));
            foreach (var param in sqlParams)
            {
                if (newColumnNames.Contains(param.ParameterName) && (NewIDs.Count > 0))
                {
                    // Substring(1) drops the '@', so "@NewID" looks up "NewID"; the dictionaries
                    // built by DBLibraryObject hold only "", so that lookup misses and NewIDs[""]
                    // is used, and a dictionary without either key throws KeyNotFoundException.
                    param.Value = NewIDs.Keys.Contains(param.ParameterName.Substring(1)) ? NewIDs[param.ParameterName.Substring(1)] : NewIDs[""];
                }
                else if (columnNames.Contains(param.ParameterName))
                {
                    param.Value = IDs.Keys.Contains(param.ParameterName.Substring(1)) ? IDs[param.ParameterName.Substring(1)] : IDs[""];
                }
                else
                {
                    // A parameter that no saveParam names is written as NULL.
                    param.Value = DBNull.Value;
                    foreach (var saveParam in saveParams)
                    {
                        if (param.ParameterName == "@" + saveParam.Item1)
                        {
                            if (string.IsNullOrEmpty(saveParam.Item2) || saveParam.Item2 == nullText)
                            { param.Value = DBNull.Value; }
                            else { param.Value = saveParam.Item2; }
                            break;
                        }
                    }
                }
                cmd.Parameters.Add(param);
            }
            if (IsNew && !IsDeleted)
            {
                foreach (SQLiteParameter param in cmd.Parameters)
                {
                    if (param.Value == DBNull.Value)
                    {
                        // In SQL a comparison with NULL is never true, so each "= @Name" whose
                        // value is NULL becomes "IS NULL"; only this call's CommandText changes,
                        // and the cached InsertSQL stays as it was.
                        cmd.CommandText = cmd.CommandText.Replace("= " + param.ParameterName, "IS NULL");
                    }
                }
            }

            // Perform SQL operation
            recsAffected = cmd.ExecuteNonQuery();

            // These checks still see the flags from before the write, and SupressDeletedRowsCheck
            // only relaxes the delete case.
            if (IsNew && !IsDeleted && recsAffected == 0) { throw new Exception("No row was inserted.  This can be caused by attempting to insert a duplicate business key."); };
            if (IsDirty && !IsNew && !IsDeleted && recsAffected == 0) { throw new Exception("No row was updated."); };
            if (IsDeleted && !IsNew && recsAffected == 0 && !SupressDeletedRowsCheck) { throw new Exception("No row was deleted."); };

            // Get last inserted rowid (if the primary key of this new table doesn't reference a "manual" key column)
            if (currentVersionDBInfo[TableName].KeyIsAutoNumber && IsNew && recsAffected != 0)
            {
                // The parameters are cleared so the scalar query runs on its own;
                // last_insert_rowid() gives the rowid of the latest insert on this connection, and
                // a result that does not parse gives 0.
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT last_insert_rowid()";

                if (!int.TryParse(cmd.ExecuteScalar().ToString(), out insertedRowID)) { insertedRowID = 0; };
            }
            IsNew = false;
            IsDirty = false;
            IsDeleted = false;

            return insertedRowID;
        }
        #endregion
    }
    #region Project Object
    /// <summary>
    /// An ID of 0 means the row has not been inserted yet, which is what base IsNew receives.
    /// </summary>
    public abstract class DBProjectObject : DBObject
    {
        #region Properties
        public int ID { get; private set; }
        #endregion

        #region Methods
        public DBProjectObject(int id, string tableName, bool isTemporary = false) : base(id == 0, tableName, isTemporary)
        {
            ID = id;
        }
        /// <summary>
        /// This hides the base property without overriding it, so code typed as DBObject, including
        /// Save, still reads the real flag; only callers typed as this class see false.
        /// </summary>
        public bool IsDeleted
        {
            get
            {
                // Does not use base.IsDeleted, as project objects return isDeleted=true when they are deleted on a per-instance basis a different way (and not in this property)
                return false;
            }
        }
        /// <summary>
        /// With the default of 0, the next Save inserts the row and adopts the generated rowid.
        /// </summary>
        public void FlagAsNew(int newID = 0)
        {
            ID = newID;
            base.FlagAsNew();
        }
        protected void Save(IList<Tuple<string, string>> saveParams, SQLiteCommand cmd = null)
        {
            int idTemp = 0;

            // The current ID is the "" fallback key and NewIDs is always empty, so updates never
            // change the key; an insert from ID 0 that returns rowid 57 sets ID to 57, while a
            // nonzero ID is kept.
            idTemp = Save((cmd != null) ? cmd : DBManagement.ProjectDBCommand, saveParams, new Dictionary<string, string>() { { "", ID.ToString() } }, new Dictionary<string, string>());
            if ((ID == 0) && (idTemp != 0)) { ID = idTemp; }
        }
        #endregion
    }
    #region Project Output
    public abstract class DBProjectOutputObject : DBProjectObject
    {
        #region Methods
        public DBProjectOutputObject(int id, string tableName, bool isTemporary = false) : base(id, tableName, isTemporary) { }
        /// <summary>
        /// Sends every save of these objects to the output temp database instead of the project
        /// database.
        /// </summary>
        protected new void Save(IList<Tuple<string, string>> saveParams)
        {
            base.Save(saveParams, DBManagement.OutputTempDBCommand);
        }
        #endregion
    }
    #endregion
    #endregion
    #region Library Object
    public abstract class DBLibraryObject : DBObject
    {
        #region Properties
        public Guid ID { get; private set; }
        #endregion

        #region Methods
        /// <summary>
        /// An empty Guid marks the object as new and is replaced at once with a fresh Guid, so ID
        /// is never empty and the insert carries its key.
        /// </summary>
        public DBLibraryObject(Guid id, string tableName) : base(id == Guid.Empty, tableName) { ID = (id == Guid.Empty) ? Guid.NewGuid() : id; }
        public void FlagAsNew(Guid newID)
        {
            ID = (newID == Guid.Empty) ? Guid.NewGuid() : newID;
            base.FlagAsNew();
        }
        /// <summary>
        /// Changes ID without touching any flag.
        /// </summary>
        public void SetNewID(Guid newID)
        {
            ID = newID;
        }
        protected void Save(SQLiteCommand cmd, IList<Tuple<string, string>> saveParams, Guid NewID, bool SupressDeletedRowsCheck = false)
        {
            // NewID is passed on only when it is non-empty and differs from ID, so an update then
            // moves the row's key from ID to NewID.
            base.Save(cmd, saveParams, new Dictionary<string, string>() { { "", ID.ToString() } }, ((NewID != Guid.Empty) && (NewID != ID)) ? new Dictionary<string, string>() { { "", NewID.ToString() } } : new Dictionary<string, string>(), SupressDeletedRowsCheck);
        }
        #endregion
    }
    #region Shared Object
    /// <summary>
    /// A library row kept in both the library and the project database, so every project sees
    /// the same row.
    /// </summary>
    public abstract class DBLibrarySharedObject : DBLibraryObject
    {
        public DBLibrarySharedObject(Guid id, string tableName) : base(id, tableName) { }
        protected void Save(IList<Tuple<string, string>> saveParams)
        {
            bool isNew = IsNew, isDirty = IsDirty, isDeleted = IsDeleted;
            base.Save(DBManagement.LocalLibraryDBCommand, saveParams, Guid.Empty);
            // The library pass clears the flags: the project pass starts from the same state.
            IsNew = isNew; IsDirty = isDirty; IsDeleted = isDeleted;
            base.Save(DBManagement.ProjectDBCommand, saveParams, Guid.Empty);
            ResetState();
        }
    }
    #endregion
    #region Isolated Object
    /// <summary>
    /// IsInLibrary and IsInProject say where the row exists now, and SaveToLibrary and
    /// SaveToProject say where it should exist after the next Save; the constructor starts each
    /// pair equal.
    /// </summary>
    public abstract class DBLibraryIsolatedObject : DBLibraryObject
    {
        #region Properties
        public bool IsInProject { get; set; }
        public bool IsInLibrary { get; set; }
        public bool SaveToProject { get; set; }
        public bool SaveToLibrary { get; set; }
        #endregion

        #region Methods
        public DBLibraryIsolatedObject(Guid id, bool isInLibrary, bool isInProject, string tableName) : base(id, tableName)
        {
            IsInLibrary = isInLibrary;
            IsInProject = isInProject;
            SaveToLibrary = isInLibrary;
            SaveToProject = isInProject;
        }
        protected new void Save(IList<Tuple<string, string>> saveParams, Guid NewID)
        {
            bool isDeleted = IsDeleted;
            bool isDirty = IsDirty;
            bool isNew = IsNew;
            // Nothing is written only when no flag is set and neither membership changes.
            if ((!IsNew) && (!IsDeleted) && (!IsDirty) && (IsInLibrary == SaveToLibrary) && (IsInProject == SaveToProject)) { return; };
            // Example: a row in the library but not the project, with SaveToLibrary false and
            // SaveToProject true and no flags set, is forced to a delete in the library, then
            // restored and forced to an insert in the project, ending with IsInLibrary false and
            // IsInProject true.
            if (IsInLibrary && !SaveToLibrary && !IsNew) { IsDeleted = true; IsDirty = false; IsNew = false; };
            if (!IsInLibrary && SaveToLibrary && !IsDeleted) { IsDeleted = false; IsDirty = false; IsNew = true; };
            if (SaveToLibrary || ((SaveToLibrary != IsInLibrary) && !IsNew))
            {
                // The row-count check is suppressed when removing a row, or when adding one while
                // it is marked deleted.
                base.Save(DBManagement.LocalLibraryDBCommand, saveParams, NewID, ((SaveToLibrary != IsInLibrary) && !SaveToLibrary) || ((SaveToLibrary != IsInLibrary) && SaveToLibrary && IsDeleted));
            }
            // The flags are restored so the project pass decides from the caller's original state,
            // not the library pass's result.
            IsNew = isNew;
            IsDirty = isDirty;
            IsDeleted = isDeleted;

            if (IsInProject && !SaveToProject && !IsNew) { IsDeleted = true; IsDirty = false; IsNew = false; };
            if (!IsInProject && SaveToProject && !IsDeleted) { IsDeleted = false; IsDirty = false; IsNew = true; };
            if (SaveToProject || ((SaveToProject != IsInProject) && !IsNew))
            {
                base.Save(DBManagement.ProjectDBCommand, saveParams, NewID, ((SaveToProject != IsInProject) && !SaveToProject) || ((SaveToProject != IsInProject) && SaveToProject && IsDeleted));
            }
            // Membership now matches the targets, and the flags are cleared for the next round.
            IsInProject = SaveToProject;
            IsInLibrary = SaveToLibrary;

            IsNew = false;
            IsDirty = false;
            IsDeleted = false;
        }
        #endregion
    }
    #endregion
    #endregion
}
