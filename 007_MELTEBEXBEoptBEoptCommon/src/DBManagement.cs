using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO.Compression;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class DBManagement
    {
        // Defines the structure of this project version of BEopt for each library, project, and output database
        // Used to update old databases to ensure compatibility
        public static IDictionary<string, SQLTableInf> CurrentVersionLibraryDBInfo = new Dictionary<string, SQLTableInf>();
        public static IDictionary<string, SQLTableInf> CurrentVersionProjectDBInfo = new Dictionary<string, SQLTableInf>();
        public static IDictionary<string, SQLTableInf> CurrentVersionOutputDBInfo = new Dictionary<string, SQLTableInf>();

        // Tables never to include when saving to / merging from a project DB
        public static IList<string> TablesToAlwaysExclude = new List<string> { "DBSettings" };

        // These facilitate handling of shared libraries
        public static bool IsUsingLibrary { get; set; }

        public const string OptionTypeAssignedFlag = "|~^~|";
        public const string DummyValueForSQLNULLs = "|^~^|";
        public const string BaseColPrefix = "base";
        public const string CompareColPrefix = "comp";

        private static string _localLibraryDBPath = String.Empty;
        private static Guid _tempDBName = Guid.Empty;
        public static Guid TempDBName
        {
            get
            {
                // The GUID is chosen once and reused. The loop retries until the project file name
                // in the temp path is free, so another running instance is not overwritten. Only
                // the project file is checked, not the output files.
                if (_tempDBName == Guid.Empty)
                {
                    Guid newGUID;
                    string newFileName;
                    string tempInputDir = ApplicationInfo.GetTempPath("");
                    do
                    {
                        newGUID = Guid.NewGuid();
                        newFileName = Path.Combine(tempInputDir, newGUID.ToString() + ".Project.sqlite");
                    } while (File.Exists(newFileName));
                    _tempDBName = newGUID;
                }
                return _tempDBName;
            }
            // Setting a new name closes the project and output temp connections. They were opened
            // against files named after the old GUID, and the lazy getters rebuild them from the
            // new name. The library, empty project and rules connections are not affected.
            set
            {
                _tempDBName = value;
                CloseProjectConnection();
                CloseOutputTempConnection();
            }
        } // Temporary name put together on the fly using a GUID for ability to run multiple instances of the application; used for project, output, and output temp databases

        private static SQLiteConnection _startupLibraryDBConnection = null;
        private static SQLiteConnection _localLibraryDBConnection = null;
        private static SQLiteConnection _emptyProjectDBConnection = null;
        private static SQLiteConnection _projectDBConnection = null;
        private static SQLiteConnection _outputTempDBConnection = null;
        private static SQLiteConnection _rulesDBConnection = null;

        private static SQLiteCommand _startupLibraryDBCommand = null;
        private static SQLiteCommand _localLibraryDBCommand = null;
        private static SQLiteCommand _emptyProjectDBCommand = null;
        private static SQLiteCommand _projectDBCommand = null;
        private static SQLiteCommand _outputTempDBCommand = null;
        private static SQLiteCommand _rulesDBCommand = null;
        private static readonly NLog.Logger scriptRunnerLogger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Closes the Rules connection for the Rules database.
        /// </summary>
        public static void CloseRulesConnection()
        {
            CloseConnection(ref _rulesDBCommand, ref _rulesDBConnection, true);
        }

        /// <summary>
        /// Closes the Project connection for the Project database.
        /// </summary>
        public static void CloseProjectConnection()
        {
            CloseConnection(ref _projectDBCommand, ref _projectDBConnection, true);
        }

        /// <summary>
        /// Closes the output temp database connection.
        /// </summary>
        public static void CloseOutputTempConnection()
        {
            CloseConnection(ref _outputTempDBCommand, ref _outputTempDBConnection, true);
        }

        /// <summary>
        /// Closes connections
        /// </summary>
        /// <param name="cmd">Reference to SQLiteCommand that's connection will be closed</param>
        public static void CloseConnection(ref SQLiteCommand cmd, bool dispose = true)
        {
            // The connection is taken from the command. Only the local copy of the reference is
            // cleared, so the caller's connection field keeps its reference.
            if (cmd == null) return;
            SQLiteConnection cnn = cmd.Connection;
            CloseConnection(ref cmd, ref cnn, dispose);
        }

        /// <summary>
        /// Closes connections.
        /// </summary>
        public static void CloseConnection(ref SQLiteCommand cmd, ref SQLiteConnection cnn, bool dispose = true)
        {
            // When cmd is null, nothing is closed, even if cnn is set, but all pools are still
            // cleared. When cmd is set, cnn must not be null.
            if (cmd != null)
            {
                if (dispose)
                {
                    cmd.Dispose();
                    cnn.Dispose();
                }
                else
                    cnn.Close();

                cnn = null;
                cmd = null;
            }

            // Pools are cleared every time so that pooled handles do not keep the database files
            // locked after a close.
            SQLiteConnection.ClearAllPools();
        }

        /// <summary>
        /// Temporary name put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempProjectDBFileName { get { return TempDBName.ToString() + ".Project.sqlite"; } }

        /// <summary>
        /// Path of the temporary output database put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempOutputDBFileName { get { return TempDBName.ToString() + ".Output.sqlite"; } }

        /// <summary>
        /// Path of the temporary output temp database put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempOutputTempDBFileName { get { return TempDBName.ToString() + ".Output.Temp.sqlite"; } }

        /// <summary>
        /// Full path of the temporary project database put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempProjectDBPath { get { return Path.Combine(ApplicationInfo.GetTempPath(""), TempProjectDBFileName); } }

        /// <summary>
        /// Full path of the temporary output database put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempOutputDBPath { get { return Path.Combine(ApplicationInfo.GetTempPath(""), TempOutputDBFileName); } }

        /// <summary>
        /// Full path of the temporary output temp database put together on the fly using a GUID for ability to run multiple instances of the application
        /// </summary>
        public static string TempOutputTempDBPath { get { return Path.Combine(ApplicationInfo.GetTempPath(""), TempOutputTempDBFileName); } }

        /// <summary>
        /// Full path of the empty project database
        /// </summary>
        public static string EmptyProjectDBPath
        {
            get
            {
                // Every read copies the empty template from the startup folder into the temp input
                // directory, overwriting any earlier copy. Callers therefore always see an
                // unchanged template.
                string srcFileName = Path.Combine(ApplicationInfo.StartupPath, Properties.Settings.Default.EmptyProjectDB);
                string dstFileName = Path.Combine(ApplicationInfo.GetTempInputDir(""), Properties.Settings.Default.EmptyProjectDB);
                CommonMethods.FileCopy(srcFileName, dstFileName, true, 5, 1000, scriptRunnerLogger);
                return dstFileName;
            }
        }

        /// <summary>
        /// Full path of the empty output database
        /// </summary>
        public static string EmptyOutputDBPath { get { return Path.Combine(ApplicationInfo.StartupPath, Properties.Settings.Default.EmptyOutputDB); } }

        /// <summary>
        /// Full startup path of the library database
        /// </summary>
        private static string StartupLibraryDBPath { get { return Path.Combine(ApplicationInfo.StartupPath, Properties.Settings.Default.StartupLibraryDB); } }

        /// <summary>
        /// Full path of non-startup library database which can be locked
        /// </summary>
        public static string LocalLibraryDBPath
        {
            get
            {
                DateTime? originalCreationDate = null;
                DateTime? newCreationDate = null;
                // This check runs only once per process. After that the cached path is returned,
                // with no new copy and no date check.
                if (String.IsNullOrEmpty(_localLibraryDBPath))
                {
                    _localLibraryDBPath = Path.Combine(ApplicationInfo.GetTempInputDir(""), Properties.Settings.Default.StartupLibraryDB);

                    // Ensure version of the library database in Data\ was also copied to Project\
                    // This does not guarantee that it is the same version, but rather, that it exists regardless
                    if (!File.Exists(Path.Combine(ApplicationInfo.GetTempProjDir(), Path.GetFileName(StartupLibraryDBPath))))
                    {
                        CommonMethods.FileCopy(StartupLibraryDBPath, Path.Combine(ApplicationInfo.GetTempProjDir(), Path.GetFileName(StartupLibraryDBPath)), false, 5, 1000, scriptRunnerLogger);
                    }

                    if (!File.Exists(_localLibraryDBPath))
                    {
                        // no project copy of library.  copy library into proj directory
                        if (!Directory.Exists(Path.GetDirectoryName(_localLibraryDBPath)))
                        {
                            CommonMethods.MkDirIfNotExists(Path.GetDirectoryName(_localLibraryDBPath), 5, 1000, scriptRunnerLogger);
                        }
                        // There will always be a local copy in project dir because it's copied from bin directory
                        // So this following method will presumably never actually get called
                        CommonMethods.FileCopy(StartupLibraryDBPath, _localLibraryDBPath, false, 5, 1000, scriptRunnerLogger);
                    }
                    else // We do have a project-specific copy of the library database
                    {
                        // If library in bin directory is newer (i.e., due to libraryMerge.exe) than the library in the project directory, 
                        // then delete/remove project version and install bin version (Recall here we're handling the database version, this is NOT
                        // a check about project version.)
                        bool cannotGetCreationDateFlag = false;
                        // The connection is opened with the owner flag. It is read twice by
                        // switching the connection string between the local and startup libraries.
                        // A throw on either read lands in the catch block, which means "replace".
                        using (SQLiteConnection localLibraryDBConnection = new SQLiteConnection(LocalLibraryDBConnectionString, true))
                        {
                            using (SQLiteCommand dbCmd = new SQLiteCommand(localLibraryDBConnection))
                            {
                                dbCmd.CommandText = "SELECT CreationDate FROM DBSettings;";
                                try
                                {
                                    localLibraryDBConnection.Open();
                                    originalCreationDate = DateTime.Parse(dbCmd.ExecuteScalar().ToString());
                                    localLibraryDBConnection.Close();

                                    localLibraryDBConnection.ConnectionString = StartupLibraryDBConnectionString;
                                    localLibraryDBConnection.Open();
                                    newCreationDate = DateTime.Parse(dbCmd.ExecuteScalar().ToString());
                                    localLibraryDBConnection.Close();
                                }
                                catch
                                {
                                    cannotGetCreationDateFlag = true;
                                }
                                finally
                                {
                                    localLibraryDBConnection.Close();
                                }
                            }
                        }
                        // Clearing the pools releases any file handle still held on the local
                        // library before the copy over it below.
                        SQLiteConnection.ClearAllPools();

                        // A newer creation date in the startup library, or a creation date that
                        // cannot be read from either file, replaces the local copy. The previous
                        // local copy is saved first as a ".bak" file. The casts are only reached
                        // when both dates were read, because a failed read sets the flag and
                        // short-circuits the check.
                        if (cannotGetCreationDateFlag || ((DateTime.Compare((DateTime)newCreationDate, (DateTime)originalCreationDate)) > 0))
                        {
                            // Save a backup and then grab the latest library db version from the startup directory
                            CommonMethods.FileCopy(LocalLibraryDBPath, LocalLibraryDBPath + ".bak", true, 5, 1000, scriptRunnerLogger);
                            CommonMethods.FileCopy(StartupLibraryDBPath, LocalLibraryDBPath, true, 5, 1000, scriptRunnerLogger);
                        }
                    }
                }
                return _localLibraryDBPath;
            }
             
        }

        /// <summary>
        /// Full path of the rules  database
        /// </summary>
        public static string RulesDBPath
        {
            get
            {
                return Path.Combine(ApplicationInfo.GetTempPath(""), Properties.Settings.Default.RulesDB);
            }
        }

        /// <summary>
        /// SQLite connection string to the startup library database
        /// </summary>
        private static string StartupLibraryDBConnectionString { get { return String.Format(Properties.Settings.Default.LibraryDBConnection, StartupLibraryDBPath); } }

        /// <summary>
        /// SQLite connection string to the library database.
        /// </summary>
        public static string LocalLibraryDBConnectionString { get { return String.Format(Properties.Settings.Default.LibraryDBConnection, LocalLibraryDBPath); } }

        /// <summary>
        /// SQLite connection string to the project database.
        /// </summary>
        public static string TempProjectDBConnectionString { get { return String.Format(Properties.Settings.Default.ProjectDBConnection, TempProjectDBPath); } }

        /// <summary>
        /// SQLite connection string to the output temp database.
        /// </summary>
        public static string TempOutputTempDBConnectionString { get { return String.Format(Properties.Settings.Default.ProjectDBConnection, TempOutputTempDBPath); } }

        /// <summary>
        /// SQLite connection string to the empty project database.
        /// </summary>
        public static string EmptyProjectDBConnectionString { get { return String.Format(Properties.Settings.Default.ProjectDBConnection, EmptyProjectDBPath); } }

        /// <summary>
        /// SQLite connection string to the rules database.
        /// </summary>
        public static string RulesDBConnectionString { get { return String.Format(Properties.Settings.Default.ProjectDBConnection, RulesDBPath); } }

        /// <summary>
        /// Reference to the library database SQLite connection
        /// </summary>
        private static SQLiteConnection LocalLibraryDBConnection
        {
            get
            {
                if (_localLibraryDBConnection == null)
                    _localLibraryDBConnection = new SQLiteConnection(LocalLibraryDBConnectionString, true);
                return _localLibraryDBConnection;
            }
        }

        /// <summary>
        /// Reference to the empty project database SQLite connection
        /// </summary>
        public static SQLiteConnection EmptyProjectDBConnection
        {
            get
            {
                if (_emptyProjectDBConnection == null)
                    _emptyProjectDBConnection = new SQLiteConnection(EmptyProjectDBConnectionString, true);
                return _emptyProjectDBConnection;
            }
        }

        /// <summary>
        /// Reference to the project database SQLite connection
        /// </summary>
        public static SQLiteConnection ProjectDBConnection
        {
            get
            {
                if (_projectDBConnection == null)
                    _projectDBConnection = new SQLiteConnection(TempProjectDBConnectionString, true);
                return _projectDBConnection;
            }
        }

        /// <summary>
        /// Reference to the output temp database SQLite connection
        /// </summary>
        public static SQLiteConnection OutputTempDBConnection
        {
            get
            {
                if (_outputTempDBConnection == null)
                    _outputTempDBConnection = new SQLiteConnection(TempOutputTempDBConnectionString, true);
                return _outputTempDBConnection;
            }
        }

        /// <summary>
        /// Reference to the rules database SQLite connection
        /// </summary>
        public static SQLiteConnection RulesDBConnection
        {
            get
            {
                if (_rulesDBConnection == null)
                    _rulesDBConnection = new SQLiteConnection(RulesDBConnectionString, true);
                return _rulesDBConnection;
            }
        }

        /// <summary>
        /// Reference to the library database SQLite command
        /// </summary>
        public static SQLiteCommand LocalLibraryDBCommand
        {
            get
            {
                if (_localLibraryDBCommand == null)
                    _localLibraryDBCommand = new SQLiteCommand(LocalLibraryDBConnection);

                if (_localLibraryDBCommand.Connection.State == System.Data.ConnectionState.Closed || _localLibraryDBCommand.Connection.State == System.Data.ConnectionState.Broken)
                {
                    _localLibraryDBCommand.Connection.Open();
                    _localLibraryDBCommand.CommandType = System.Data.CommandType.Text;
                    _localLibraryDBCommand.CommandText = "PRAGMA foreign_keys = 1";
                    _localLibraryDBCommand.ExecuteNonQuery();
                }
                return _localLibraryDBCommand;
            }
        }

        /// <summary>
        /// Reference to the empty project database SQLite command
        /// </summary>
        public static SQLiteCommand EmptyProjectDBCommand
        {
            get
            {
                if (_emptyProjectDBCommand == null)
                    _emptyProjectDBCommand = new SQLiteCommand(EmptyProjectDBConnection);

                if (_emptyProjectDBCommand.Connection.State == System.Data.ConnectionState.Closed || _emptyProjectDBCommand.Connection.State == System.Data.ConnectionState.Broken)
                {
                    _emptyProjectDBCommand.Connection.Open();
                    _emptyProjectDBCommand.CommandType = System.Data.CommandType.Text;
                    _emptyProjectDBCommand.CommandText = "PRAGMA foreign_keys = 1";
                    _emptyProjectDBCommand.ExecuteNonQuery();
                }
                return _emptyProjectDBCommand;
            }
        }

        /// <summary>
        /// Reference to the project database SQLite command
        /// </summary>
        public static SQLiteCommand ProjectDBCommand
        {
            get
            {
                if (_projectDBCommand == null)
                    _projectDBCommand = new SQLiteCommand(ProjectDBConnection);

                if (_projectDBCommand.Connection.State == System.Data.ConnectionState.Closed || _projectDBCommand.Connection.State == System.Data.ConnectionState.Broken)
                {
                    _projectDBCommand.Connection.Open();
                    _projectDBCommand.CommandType = System.Data.CommandType.Text;
                    _projectDBCommand.CommandText = "PRAGMA foreign_keys = 1";
                    _projectDBCommand.ExecuteNonQuery();
                }
                return _projectDBCommand;
            }
        }

        /// <summary>
        /// Reference to the temporary output temp database SQLite command
        /// </summary>
        public static SQLiteCommand OutputTempDBCommand
        {
            get
            {
                if (_outputTempDBCommand == null)
                    _outputTempDBCommand = new SQLiteCommand(OutputTempDBConnection);

                if (_outputTempDBCommand.Connection.State == System.Data.ConnectionState.Closed || _outputTempDBCommand.Connection.State == System.Data.ConnectionState.Broken)
                {
                    _outputTempDBCommand.Connection.Open();
                    _outputTempDBCommand.CommandType = System.Data.CommandType.Text;
                    _outputTempDBCommand.CommandText = "PRAGMA foreign_keys = 1";
                    _outputTempDBCommand.ExecuteNonQuery();
                }
                return _outputTempDBCommand;
            }
        }

        /// <summary>
        /// Reference to the rules database SQLite command
        /// </summary>
        public static SQLiteCommand RulesDBCommand
        {
            get
            {
                if (_rulesDBCommand == null)
                    _rulesDBCommand = new SQLiteCommand(RulesDBConnection);

                if (_rulesDBCommand.Connection.State == System.Data.ConnectionState.Closed || _rulesDBCommand.Connection.State == System.Data.ConnectionState.Broken)
                {
                    _rulesDBCommand.Connection.Open();
                    _rulesDBCommand.CommandType = System.Data.CommandType.Text;
                    _rulesDBCommand.CommandText = "PRAGMA foreign_keys = 1";
                    _rulesDBCommand.ExecuteNonQuery();
                }
                return _rulesDBCommand;
            }
        }

        /// <summary>
        /// Determines if the input DB is a library DB.  Used to support user default projects and to prevent accidental overwrite 
        /// of the library DB for non-superusers.
        /// </summary>
        /// <param name="cmd">SQLiteCommand to use</param>
        /// <returns>True, if the DB is a library DB.  False, otherwise</returns>
        public static bool IsLibraryDB(SQLiteCommand cmd)
        {
            bool retVal = false;
            bool CloseConnectionFlag = false;
            if (cmd != null)
            {
                // This test should be able to be applied to startup libraries, existing libraries (from BEopt v1.0.0), and user-selected libraries.
                cmd.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = 'DBSettings' AND sql LIKE '%IsLibraryLocked%';";
                if (cmd.Connection.State == System.Data.ConnectionState.Closed || cmd.Connection.State == System.Data.ConnectionState.Broken)
                {
                    CloseConnectionFlag = true;
                    cmd.Connection.Open();
                }
                if (cmd.ExecuteScalar().ToString() == "1")
                    retVal = true;
                // The connection is closed only if this method opened it. That close disposes the
                // command and connection and sets the caller's cmd argument to null only inside
                // this method.
                if (CloseConnectionFlag)
                    CloseConnection(ref cmd, true);
            }

            return retVal;
        }

        /// <summary>
        /// Locks the library database with a flag to prevent other instances of the application from performing certain actions
        /// to the library database.
        /// </summary>
        /// <returns>True if successful</returns>
        public static bool LockLibrary()
        {
            SQLiteCommand cmd = LocalLibraryDBCommand;
            cmd.Parameters.Clear();
            cmd.CommandText = "SELECT COUNT(*) FROM main.DBSettings WHERE IsLibraryLocked = 1;";
            // Any row already locked means another instance owns the library. Check and set are
            // two separate statements with no transaction around them.
            if (cmd.ExecuteScalar().ToString() != "0")
            {
                IsUsingLibrary = false;
                return false;
            }
            cmd.CommandText = "UPDATE main.DBSettings SET IsLibraryLocked = 1;";
            cmd.ExecuteNonQuery();
            IsUsingLibrary = true;
            return true;
        }

        /// <summary>
        /// Removes the lock on the library
        /// </summary>
        public static void UnlockLibrary()
        {
            SQLiteCommand cmd = LocalLibraryDBCommand;
            cmd.Parameters.Clear();
            cmd.CommandText = "UPDATE main.DBSettings SET IsLibraryLocked = 0;";
            cmd.ExecuteNonQuery();
            IsUsingLibrary = false;
        }

        /// <summary>
        /// Initializes the project database.  It does this by copying the database at EmptyProjectDBPath to the
        /// directory TempThisProjectInputDir to ensure that each project is using its own copy of the database
        /// </summary>
        public static void InitializeDB()
        {
            SQLiteCommand cmd = null;

            IList<string> OrderedTables = new List<string>();

            // Close open connection if exists
            CloseProjectConnection();

            // Copy cleared template project db into project folder
            CommonMethods.FileDeleteIfExists(TempProjectDBPath, 5, 1000, scriptRunnerLogger);
            CommonMethods.FileCopy(EmptyProjectDBPath, TempProjectDBPath, true, 5, 1000, scriptRunnerLogger);

            // Copy empty output db from bin folder to project folder
            CommonMethods.FileDeleteIfExists(TempOutputDBPath, 5, 1000, scriptRunnerLogger);
            CommonMethods.FileCopy(EmptyOutputDBPath, TempOutputDBPath, true, 5, 1000, scriptRunnerLogger);

            // Close open connection if exists
            CloseOutputTempConnection();

            // Copy cleared template output temp db into project folder
            CommonMethods.FileDeleteIfExists(TempOutputTempDBPath, 5, 1000, scriptRunnerLogger);
            CommonMethods.FileCopy(EmptyOutputDBPath, TempOutputTempDBPath, true, 5, 1000, scriptRunnerLogger);

            // Initialize schema holders
            if (CurrentVersionLibraryDBInfo.Count == 0)
                CurrentVersionLibraryDBInfo = GetDBSchema(LocalLibraryDBCommand);
            if (CurrentVersionProjectDBInfo.Count == 0)
                CurrentVersionProjectDBInfo = GetDBSchema(EmptyProjectDBCommand);
            if (CurrentVersionOutputDBInfo.Count == 0)
                CurrentVersionOutputDBInfo = GetDBSchema(OutputTempDBCommand);

            // Initialize project db
            IList<string> ExcludedTables = new List<string>();
            foreach (string s in TablesToAlwaysExclude)
                ExcludedTables.Add(s);
            // Tables that are in the library schema but not the project schema are excluded.
            // Without this, GenerateTableList would order tables that have no project counterpart
            // to insert into.
            foreach (string s in CurrentVersionLibraryDBInfo.Keys.Select(t => t).Except(CurrentVersionProjectDBInfo.Keys.Select(tb => tb)))
                ExcludedTables.Add(s);

            // The order puts parents before children. The inserts below run with foreign_keys on,
            // so a child row inserted before its parent would fail.
            OrderedTables = GenerateTableList(ExcludedTables, false);

            cmd = ProjectDBCommand;
            cmd.Parameters.Clear();
            // The library is attached to the project connection as MEASURESDB. The initialization
            // statements are expected to read from it. Single quotes in the path are doubled so
            // the path stays one SQL string literal.
            cmd.CommandText = "ATTACH '" + LocalLibraryDBPath.Replace("'", "''") + "' AS MEASURESDB";
            cmd.ExecuteNonQuery();
            try
            {
                // All table inserts commit together. If one fails, the project database keeps the
                // empty template contents.
                using (var transaction = cmd.Connection.BeginTransaction())
                {
                    for (int j = 0; j < OrderedTables.Count; j++)
                    {
                        cmd.CommandText = CurrentVersionLibraryDBInfo[OrderedTables[j]].GetEmptyProjectInitializationInsertStatement();

                        // Tables whose SQLTableInf produces no initialization statement are
                        // skipped.
                        if (!String.IsNullOrEmpty(cmd.CommandText))
                            cmd.ExecuteNonQuery();
                    }
                    transaction.Commit();
                }
            }
            finally
            {
                cmd.CommandText = "DETACH MEASURESDB";
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Identifies and renames conflicts in the GUIDs and names between the library database and the project
        /// database.  Updates the current project database to mirror the library.
        /// </summary>
        public static bool ProcessConflicts()
        {
            bool retVal = false;
            Guid newGUID;
            string newName;
            IList<Tuple<Guid, string>> conflicts = new List<Tuple<Guid, string>>();
            IList<string> nameList = new List<string>();
            IList<Tuple<Guid, Guid>> phProps = new List<Tuple<Guid, Guid>>();
            // The library is locked for the whole reconciliation. If another instance holds the
            // lock, this returns false and changes nothing. The finally block below always
            // unlocks, because it is reached only after the lock succeeded.
            if (!LockLibrary())
                return false;
            SQLiteCommand cmd = LocalLibraryDBCommand;
            cmd.Parameters.Clear();
            // The library connection is main. The output and project databases are attached to it,
            // so one statement can join across all three files.
            cmd.CommandText = "ATTACH '" + TempOutputDBPath.Replace("'", "''") + "' AS OUTPUTDB";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "ATTACH '" + TempProjectDBPath.Replace("'", "''") + "' AS PROJECTDB";
            cmd.ExecuteNonQuery();
            try
            {
                conflicts.Clear();
                nameList.Clear();
                // Get a list of all options currently in the project database
                cmd.CommandText = "SELECT OptionName FROM PROJECTDB.Option UNION SELECT OptionName FROM main.Option;";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                        while (dr.Read()) // OptionName
                            nameList.Add(dr.GetString(0));
                }
                // Get conflicts for user defined options
                cmd.CommandText =
                    "SELECT p.OptionGUID, p.OptionName FROM PROJECTDB.Option p JOIN PROJECTDB.PhysicalProperty pp ON p.OptionGUID = pp.OptionGUID JOIN main.Option l ON p.OptionName = l.OptionName AND p.CategoryID = l.CategoryID JOIN main.PhysicalProperty lp ON l.OptionGUID = lp.OptionGUID AND lp.PhysicalPropertyTypeID = pp.PhysicalPropertyTypeID WHERE l.OptionGUID <> p.OptionGUID AND l.IsUserDefined = 1 AND (l.CategoryOptionTypeID <> p.CategoryOptionTypeID OR lp.PhysicalPropertyValue <> pp.PhysicalPropertyValue) " +
                    "UNION SELECT p.OptionGUID, p.OptionName FROM PROJECTDB.Option p JOIN PROJECTDB.EconomicProperty pp ON p.OptionGUID = pp.OptionGUID JOIN main.Option l ON p.OptionName = l.OptionName AND p.CategoryID = l.CategoryID JOIN main.EconomicProperty lp ON l.OptionGUID = lp.OptionGUID AND lp.EconomicPropertyTypeID = pp.EconomicPropertyTypeID WHERE l.OptionGUID <> p.OptionGUID AND lp.EconomicPropertyValue <> pp.EconomicPropertyValue " +
                    "UNION SELECT p.OptionGUID, p.OptionName FROM PROJECTDB.Option p JOIN PROJECTDB.Measure pm ON (p.OptionGUID = pm.AfterOptionGUID OR (p.OptionGUID = pm.BeforeOptionGUID AND pm.AfterOptionGUID IS NULL)) JOIN PROJECTDB.EconomicProperty pp ON pm.MeasureGUID = pp.MeasureGUID JOIN main.Option l ON p.OptionName = l.OptionName AND p.CategoryID = l.CategoryID JOIN main.Measure lm ON ((l.OptionGUID = lm.AfterOptionGUID AND IFNULL(lm.BeforeOptionGUID, '') = IFNULL(pm.BeforeOptionGUID, '')) OR (l.OptionGUID = lm.BeforeOptionGUID AND lm.AfterOptionGUID IS NULL)) JOIN main.EconomicProperty lp ON lm.MeasureGUID = lp.MeasureGUID AND lp.EconomicPropertyTypeID = pp.EconomicPropertyTypeID WHERE l.OptionGUID <> p.OptionGUID AND lp.EconomicPropertyValue <> pp.EconomicPropertyValue;";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            conflicts.Add(Tuple.Create<Guid, string>(dr.GetGuid(0), dr.GetString(1))); // OptionGUID OptionName
                    }
                }
                cmd.CommandText = "UPDATE PROJECTDB.Option SET OptionName = @Name WHERE OptionGUID = @ID;";
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@ID"));
                cmd.Parameters.Add(new SQLiteParameter("@Name"));
                foreach (Tuple<Guid, string> t in conflicts)
                {
                    newName = CommonMethods.GetNewName(t.Item2, nameList);
                    // Each new name is added to nameList at once. Two conflicts with the same
                    // original name then get different new names.
                    nameList.Add(newName);
                    cmd.Parameters[0].Value = t.Item1.ToString();
                    cmd.Parameters[1].Value = newName;
                    cmd.ExecuteNonQuery();
                }
                cmd.Parameters.Clear();
                // Update option GUID references in the output database
                cmd.CommandText = "UPDATE OUTPUTDB.BEoptOutputPointOptionDiff SET OptionGUID = (SELECT l.OptionGUID FROM main.Option l JOIN PROJECTDB.Option p ON l.OptionName = p.OptionName AND l.CategoryID = p.CategoryID WHERE p.OptionGUID = OUTPUTDB.BEoptOutputPointOptionDiff.OptionGUID) WHERE OptionGUID IN (SELECT p.OptionGUID FROM PROJECTDB.Option p JOIN main.Option l ON p.OptionName = l.OptionName AND p.CategoryID = l.CategoryID WHERE l.OptionGUID <> p.OptionGUID);";
                int updatedRows = cmd.ExecuteNonQuery();
                if ((updatedRows.ToString() != "0") && !retVal)
                    retVal = true;
                // Update options in the project database using GUIDs from library
                cmd.CommandText = "UPDATE PROJECTDB.Option SET OptionGUID = (SELECT OptionGUID FROM main.Option WHERE OptionName = PROJECTDB.Option.OptionName AND CategoryID = PROJECTDB.Option.CategoryID) WHERE OptionGUID IN (SELECT p.OptionGUID FROM PROJECTDB.Option p JOIN main.Option l ON p.OptionName = l.OptionName AND p.CategoryID = l.CategoryID WHERE l.OptionGUID <> p.OptionGUID);";
                updatedRows = cmd.ExecuteNonQuery();
                if ((updatedRows.ToString() != "0") && !retVal)
                    retVal = true;
                // After the GUIDs are aligned, the IsNewProjectDefault flag is copied from the
                // library for options with the same GUID.
                cmd.CommandText = "UPDATE PROJECTDB.Option SET IsNewProjectDefault = (SELECT IsNewProjectDefault FROM main.Option WHERE OptionGUID = PROJECTDB.Option.OptionGUID) WHERE OptionGUID IN (SELECT p.OptionGUID FROM PROJECTDB.Option p JOIN main.Option l ON p.OptionGUID = l.OptionGUID WHERE l.IsNewProjectDefault <> p.IsNewProjectDefault);";
                updatedRows = cmd.ExecuteNonQuery();
                if ((updatedRows.ToString() != "0") && !retVal)
                    retVal = true;
                conflicts.Clear();
                // Get the conflicts
                cmd.CommandText =
                    "SELECT DISTINCT p.OptionGUID, p.OptionName " +
                    "FROM PROJECTDB.Option p " +
                        "JOIN PROJECTDB.PhysicalProperty pp " +
                            "ON p.OptionGUID = pp.OptionGUID " +
                        "JOIN main.Option l " +
                            "ON p.OptionGUID = l.OptionGUID " +
                        "JOIN main.PhysicalProperty lp " +
                            "ON l.OptionGUID = lp.OptionGUID " +
                            "AND lp.PhysicalPropertyTypeID = pp.PhysicalPropertyTypeID " +
                    "WHERE l.IsUserDefined = 1 " +
                        "AND (l.OptionName <> p.OptionName " +
                            "OR l.CategoryOptionTypeID <> p.CategoryOptionTypeID " +
                            "OR lp.PhysicalPropertyValue <> pp.PhysicalPropertyValue) " +
                    "UNION " +
                    "SELECT p.OptionGUID, p.OptionName " +
                    "FROM PROJECTDB.Option p " +
                        "JOIN PROJECTDB.EconomicProperty pp " +
                            "ON p.OptionGUID = pp.OptionGUID " +
                        "JOIN main.Option l " +
                            "ON p.OptionGUID = l.OptionGUID " +
                        "JOIN main.EconomicProperty lp " +
                            "ON l.OptionGUID = lp.OptionGUID " +
                            "AND lp.EconomicPropertyTypeID = pp.EconomicPropertyTypeID " +
                    "WHERE lp.EconomicPropertyValue <> pp.EconomicPropertyValue " +
                    "UNION " +
                    "SELECT p.OptionGUID, p.OptionName " +
                    "FROM PROJECTDB.Option p " +
                        "JOIN PROJECTDB.Measure pm " +
                            "ON (p.OptionGUID = pm.AfterOptionGUID " +
                            "OR (p.OptionGUID = pm.BeforeOptionGUID " +
                            "AND pm.AfterOptionGUID IS NULL)) " +
                        "JOIN PROJECTDB.EconomicProperty pp " +
                            "ON pm.MeasureGUID = pp.MeasureGUID " +
                        "JOIN main.Option l " +
                            "ON p.OptionGUID = l.OptionGUID " +
                        "JOIN main.Measure lm " +
                            "ON ((l.OptionGUID = lm.AfterOptionGUID " +
                            "AND IFNULL(lm.BeforeOptionGUID, '') = IFNULL(pm.BeforeOptionGUID, '')) " +
                            "OR (l.OptionGUID = lm.BeforeOptionGUID " +
                            "AND lm.AfterOptionGUID IS NULL)) " +
                        "JOIN main.EconomicProperty lp " +
                            "ON lm.MeasureGUID = lp.MeasureGUID " +
                            "AND lp.EconomicPropertyTypeID = pp.EconomicPropertyTypeID " +
                    "WHERE lp.EconomicPropertyValue <> pp.EconomicPropertyValue;";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            conflicts.Add(Tuple.Create<Guid, string>(dr.GetGuid(0), dr.GetString(1))); // OptionGUID OptionName
                    }
                }
                // Every table that refers to the old option GUID is repointed at the new one in
                // the project and output databases: the option itself, both category default
                // columns, and the output diff rows. A reference not listed here would be left
                // dangling.
                foreach (Tuple<Guid, string> t in conflicts)
                {
                    newGUID = Guid.NewGuid();
                    newName = CommonMethods.GetNewName(t.Item2, nameList);
                    nameList.Add(newName);
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(new SQLiteParameter("@OldID", t.Item1.ToString()));
                    cmd.Parameters.Add(new SQLiteParameter("@NewID", newGUID.ToString()));
                    cmd.Parameters.Add(new SQLiteParameter("@Name", newName));
                    cmd.CommandText = "UPDATE PROJECTDB.Option SET OptionGUID = @NewID, OptionName = @Name, IsUserDefined = 1 WHERE OptionGUID = @OldID;";
                    cmd.ExecuteNonQuery();
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(new SQLiteParameter("@OldID", t.Item1.ToString()));
                    cmd.Parameters.Add(new SQLiteParameter("@NewID", newGUID.ToString()));
                    cmd.CommandText = "UPDATE PROJECTDB.Category SET NewConstructionDefaultOptionGUID = @NewID WHERE NewConstructionDefaultOptionGUID = @OldID;";
                    cmd.ExecuteNonQuery();
                    cmd.CommandText = "UPDATE PROJECTDB.Category SET RetrofitDefaultOptionGUID = @NewID WHERE RetrofitDefaultOptionGUID = @OldID;";
                    cmd.ExecuteNonQuery();
                    cmd.CommandText = "UPDATE OUTPUTDB.BEoptOutputPointOptionDiff SET OptionGUID = @NewID WHERE OptionGUID = @OldID;";
                    cmd.ExecuteNonQuery();
                }
                // Physical Properties
                cmd.Parameters.Clear();
                // Physical property rows whose GUID matches a library row but whose type or option
                // differs get a fresh GUID. This only applies when the option is user defined in
                // either database.
                cmd.CommandText = "SELECT DISTINCT p.PhysicalPropertyGUID FROM PROJECTDB.PhysicalProperty p JOIN main.PhysicalProperty l ON p.PhysicalPropertyGUID = l.PhysicalPropertyGUID WHERE (l.PhysicalPropertyTypeID <> p.PhysicalPropertyTypeID OR l.OptionGUID <> p.OptionGUID) AND p.OptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1);";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            phProps.Add(Tuple.Create<Guid, Guid>(Guid.NewGuid(), dr.GetGuid(0))); // NewGUID, OldGUID
                    }
                }
                cmd.CommandText = "UPDATE PROJECTDB.PhysicalProperty SET PhysicalPropertyGUID = @NewID WHERE PhysicalPropertyGUID = @OldID;";
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@NewID"));
                cmd.Parameters.Add(new SQLiteParameter("@OldID"));
                foreach (Tuple<Guid, Guid> t in phProps)
                {
                    cmd.Parameters[0].Value = t.Item1.ToString();
                    cmd.Parameters[1].Value = t.Item2.ToString();
                    cmd.ExecuteNonQuery();
                }
                
                // Performance Levels
                cmd.Parameters.Clear();
                // Performance levels that match the library on option, type and date take the
                // library GUID. Then those that share a GUID but differ in type or option get a
                // fresh GUID below.
                cmd.CommandText = "UPDATE PROJECTDB.PerformanceLevel SET PerformanceLevelGUID = (SELECT PerformanceLevelGUID FROM main.PerformanceLevel WHERE OptionGUID = PROJECTDB.PerformanceLevel.OptionGUID AND PerformanceLevelTypeID = PROJECTDB.PerformanceLevel.PerformanceLevelTypeID AND PerformanceLevelDate = PROJECTDB.PerformanceLevel.PerformanceLevelDate) WHERE PerformanceLevelGUID IN (SELECT p.PerformanceLevelGUID FROM PROJECTDB.PerformanceLevel p JOIN main.PerformanceLevel l ON p.OptionGUID = l.OptionGUID AND p.PerformanceLevelTypeID = l.PerformanceLevelTypeID AND l.PerformanceLevelDate = p.PerformanceLevelDate WHERE l.PerformanceLevelGUID <> p.PerformanceLevelGUID AND l.OptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1));";
                updatedRows = cmd.ExecuteNonQuery();
                if ((updatedRows.ToString() != "0") && !retVal)
                    retVal = true;
                phProps.Clear();
                cmd.CommandText = "SELECT DISTINCT p.PerformanceLevelGUID FROM PROJECTDB.PerformanceLevel p JOIN main.PerformanceLevel l ON p.PerformanceLevelGUID = l.PerformanceLevelGUID WHERE(l.PerformanceLevelTypeID <> p.PerformanceLevelTypeID OR l.OptionGUID <> p.OptionGUID) AND l.OptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1);";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            phProps.Add(Tuple.Create<Guid, Guid>(Guid.NewGuid(), dr.GetGuid(0))); // NewGUID, OldGUID
                    }
                }
                cmd.CommandText = "UPDATE PROJECTDB.PerformanceLevel SET PerformanceLevelGUID = @NewID WHERE PerformanceLevelGUID = @OldID;";
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@NewID"));
                cmd.Parameters.Add(new SQLiteParameter("@OldID"));
                foreach (Tuple<Guid, Guid> t in phProps)
                {
                    cmd.Parameters[0].Value = t.Item1.ToString();
                    cmd.Parameters[1].Value = t.Item2.ToString();
                    cmd.ExecuteNonQuery();
                }
                // Measures
                cmd.Parameters.Clear();
                // Measures match on before option, after option and action. A null before option
                // or action is compared as an empty string so that two null values are treated as
                // equal. Measures are handled after options, so they compare the option GUIDs
                // already aligned above.
                cmd.CommandText = "UPDATE PROJECTDB.Measure SET MeasureGUID = (SELECT MeasureGUID FROM main.Measure WHERE IFNULL(BeforeOptionGUID, '') = IFNULL(PROJECTDB.Measure.BeforeOptionGUID, '') AND AfterOptionGUID = PROJECTDB.Measure.AfterOptionGUID AND IFNULL(ActionID, '') = IFNULL(PROJECTDB.Measure.ActionID, '')) WHERE MeasureGUID IN (SELECT p.MeasureGUID FROM PROJECTDB.Measure p JOIN main.Measure l ON IFNULL(l.BeforeOptionGUID, '') = IFNULL(p.BeforeOptionGUID, '') AND p.AfterOptionGUID = l.AfterOptionGUID AND IFNULL(l.ActionID, '') = IFNULL(p.ActionID, '') WHERE l.MeasureGUID <> p.MeasureGUID AND (l.BeforeOptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1) OR l.AfterOptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1)));";
                updatedRows = cmd.ExecuteNonQuery();
                if ((updatedRows.ToString() != "0") && !retVal)
                    retVal = true;
                phProps.Clear();
                // Here the comparison treats a null ActionID as -1 rather than an empty string,
                // while the match above uses an empty string. Both forms make two nulls compare
                // equal.
                cmd.CommandText = "SELECT DISTINCT p.MeasureGUID FROM PROJECTDB.Measure p JOIN main.Measure l ON p.MeasureGUID = l.MeasureGUID WHERE (IFNULL(l.ActionID, -1) <> IFNULL(p.ActionID, -1) OR l.AfterOptionGUID <> p.AfterOptionGUID OR IFNULL(l.BeforeOptionGUID, '') <> IFNULL(p.BeforeOptionGUID, '')) AND (l.BeforeOptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1) OR l.AfterOptionGUID IN (SELECT OptionGUID FROM main.Option WHERE IsUserDefined = 1 UNION SELECT OptionGUID FROM PROJECTDB.Option WHERE IsUserDefined = 1));";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            phProps.Add(Tuple.Create<Guid, Guid>(Guid.NewGuid(), dr.GetGuid(0))); // NewGUID, OldGUID
                    }
                }
                cmd.CommandText = "UPDATE PROJECTDB.Measure SET MeasureGUID = @NewID WHERE MeasureGUID = @OldID;";
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@NewID"));
                cmd.Parameters.Add(new SQLiteParameter("@OldID"));
                foreach (Tuple<Guid, Guid> t in phProps)
                {
                    cmd.Parameters[0].Value = t.Item1.ToString();
                    cmd.Parameters[1].Value = t.Item2.ToString();
                    cmd.ExecuteNonQuery();
                }
                // Options / Measures
                phProps.Clear();
                // Economic properties are checked last for every option, not only user-defined
                // ones. A row whose GUID matches the library but whose type, option or measure
                // differs gets a fresh GUID.
                cmd.CommandText = "SELECT DISTINCT p.EconomicPropertyGUID FROM PROJECTDB.EconomicProperty p JOIN main.EconomicProperty l ON p.EconomicPropertyGUID = l.EconomicPropertyGUID WHERE l.EconomicPropertyTypeID <> p.EconomicPropertyTypeID OR IFNULL(l.OptionGUID, '') <> IFNULL(p.OptionGUID, '') OR IFNULL(l.MeasureGUID, '') <> IFNULL(p.MeasureGUID, '');";
                using (SQLiteDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        if (!retVal)
                            retVal = true;
                        while (dr.Read())
                            phProps.Add(Tuple.Create<Guid, Guid>(Guid.NewGuid(), dr.GetGuid(0))); // NewGUID, OldGUID
                    }
                }
                cmd.CommandText = "UPDATE PROJECTDB.EconomicProperty SET EconomicPropertyGUID = @NewID WHERE EconomicPropertyGUID = @OldID;";
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@NewID"));
                cmd.Parameters.Add(new SQLiteParameter("@OldID"));
                foreach (Tuple<Guid, Guid> t in phProps)
                {
                    cmd.Parameters[0].Value = t.Item1.ToString();
                    cmd.Parameters[1].Value = t.Item2.ToString();
                    cmd.ExecuteNonQuery();
                }
            }
            finally
            {
                // PROJECTDB is detached first, then the lock is released, then OUTPUTDB is
                // detached. UnlockLibrary reuses this same command and changes its text and
                // parameters, so the DETACH statements must set their own text.
                cmd.CommandText = "DETACH PROJECTDB";
                cmd.ExecuteNonQuery();
                // Release lock of main.DBSettings
                UnlockLibrary();
                cmd.CommandText = "DETACH OUTPUTDB";
                cmd.ExecuteNonQuery();
            }
            // The result is true when any rename, GUID change, flag copy or output update took
            // place.
            return retVal;
        }

        /// <summary>
        /// Saves data to the specified database channel using a specified SQL command
        /// </summary>
        /// <param name="cmd">The SQLite command</param>
        /// <param name="Parameters">List of SQL parameters as used in the command</param>
        /// <param name="SQL">Command SQL with parameterized arguments</param>
        public static void SaveObject(SQLiteCommand cmd, IList<SQLiteParameter> Parameters, string SQL)
        {
            // A null or empty SQL string is a no-op. Any execution failure is rethrown wrapped,
            // with the database error as the inner exception.
            if (!String.IsNullOrEmpty(SQL))
            {
                cmd.CommandText = SQL;
                cmd.Parameters.Clear();
                foreach (SQLiteParameter p in Parameters)
                    cmd.Parameters.Add(p);
                try
                {
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    throw new Exception("Update of database failed.", ex);
                }
            }
        }

        /// <summary>
        /// Generate the table order list.  This routine depends on all tables having a primary key not associated with a foriegn key clause 
        /// called "<table>ID".  Perhaps not the best assumption, but seemingly pervasive, so that all first-generation (non-FK PK) tables are determined first,
        /// and then the list built for tables where all FKs (by column) are already in the list.  This permits inserting the tables in the proper order.
        /// </summary>
        /// <param name="ExcludedTables">List of tables to exclude</param>
        /// <param name="IsProjectDB">true, if this is the table list for a project DB.  false, if for library DB.</param>
        public static IList<string> GenerateTableList(IList<string> ExcludedTables, bool IsProjectDB)
        {
            IList<string> OrderedTableList = new List<string>();
            // This is reset for each candidate table. It is true when the table still references a
            // table that has not yet been placed.
            bool HasUngularFK = false;

            // Project ordering uses the project schema and library ordering uses the library
            // schema. Both dictionaries must already be filled, as InitializeDB fills them, or the
            // result is an empty list.
            IDictionary<string, SQLTableInf> CurrentVersionInfo = (IsProjectDB) ? CurrentVersionProjectDBInfo : CurrentVersionLibraryDBInfo;

            // Create the initial list of first-generation tables (Those with no FK references)
            foreach (string key in CurrentVersionInfo.Keys)
            {
                if (!(ExcludedTables.Contains(key) || OrderedTableList.Contains(key)))
                {
                    // First-generation tables are those with no column carrying a foreign key
                    // clause. They can be inserted before anything else.
                    if (CurrentVersionInfo[key].Columns.Where(c => !string.IsNullOrEmpty(c.ForeignKeyClause)).Select(c => c.Name).Count() == 0)
                        OrderedTableList.Add(key);
                }
            }

            // Loops until every non-excluded table is placed. The bound subtracts
            // ExcludedTables.Count, so an excluded name that is not a key of the schema makes the
            // target too small, and a duplicate name in ExcludedTables does the same. A table
            // whose foreign keys point at each other in a cycle is never added on any pass.
            while (OrderedTableList.Count < CurrentVersionInfo.Keys.Count - ExcludedTables.Count) // loop till all tables with FKs added back in dependency order
            {
                foreach (string key in CurrentVersionInfo.Keys)
                {
                    if (!(ExcludedTables.Contains(key) || OrderedTableList.Contains(key)))
                    {
                        HasUngularFK = false;
                        foreach (string FKtbl in CurrentVersionInfo.Keys)
                        {
                            if (!(ExcludedTables.Contains(FKtbl) || OrderedTableList.Contains(FKtbl)))
                            {
                                // A table is held back while any column's foreign key clause
                                // starts with the name of a table not yet placed, followed by "(".
                                // For example, a clause "Option(OptionGUID)" holds a table back
                                // until "Option" is in the list. This call reads ForeignKeyClause
                                // without a null check, so it relies on SQLTableInf giving an
                                // empty string rather than null for columns without a key.
                                if (CurrentVersionInfo[key].Columns.Where(c => c.ForeignKeyClause.StartsWith(FKtbl + "(")).Select(c => c.Name).Count() > 0)
                                {
                                    // Add FK table to the end of the list later..
                                    HasUngularFK = true;
                                    break;
                                }
                            }
                        }
                        if (!HasUngularFK)
                            OrderedTableList.Add(key);
                    }
                }
            }

            return OrderedTableList;
        }

        /// <summary>
        /// Commands are disposed before connections. The empty project command and connection are
        /// not released here.
        /// </summary>
        public static void Dispose()
        {
            if (_rulesDBCommand != null)
            {
                _rulesDBCommand.Dispose();
                _rulesDBCommand = null;
            }
            if (_outputTempDBCommand != null)
            {
                _outputTempDBCommand.Dispose();
                _outputTempDBCommand = null;
            }
            if (_startupLibraryDBCommand != null)
            {
                _startupLibraryDBCommand.Dispose();
                _startupLibraryDBCommand = null;
            }
            if (_localLibraryDBCommand != null)
            {
                _localLibraryDBCommand.Dispose();
                _localLibraryDBCommand = null;
            }
            if (_projectDBCommand != null)
            {
                _projectDBCommand.Dispose();
                _projectDBCommand = null;
            }
            if (_rulesDBConnection != null)
            {
                _rulesDBConnection.Dispose();
                _rulesDBConnection = null;
            }
            if (_outputTempDBConnection != null)
            {
                _outputTempDBConnection.Dispose();
                _outputTempDBConnection = null;
            }
            if (_startupLibraryDBConnection != null)
            {
                _startupLibraryDBConnection.Dispose();
                _startupLibraryDBConnection = null;
            }
            if (_localLibraryDBConnection != null)
            {
                _localLibraryDBConnection.Dispose();
                _localLibraryDBConnection = null;
            }
            if (_projectDBConnection != null)
            {
                _projectDBConnection.Dispose();
                _projectDBConnection = null;
            }

            // Just in case..
            SQLiteConnection.ClearAllPools();
        }

        /// <summary>
        /// Gets the version of the project database from the startup directory (this project version), not the input directory.
        /// </summary>
        /// <returns>version as string</returns>
        public static string GetCurrentProjectDBVersion()
        {
            // The working directory is set to the startup folder before the empty project command
            // is used.
            Directory.SetCurrentDirectory(ApplicationInfo.StartupPath);
            return GetDBVersion(EmptyProjectDBCommand);
        }

        /// <summary>
        /// Get the version of the specified project database
        /// </summary>
        /// <param name="DBFileName">file name of the project database which must be in the temp project directory</param>
        public static string GetDBVersion(string DBFileName)
        {
            string dbVersion = string.Empty;
            // The file name is resolved against the temp path.
            // IsDBVersionCompatibleAndProjFileValid passes a full path, and Path.Combine returns a
            // rooted second argument unchanged.
            using (SQLiteConnection cnn = new SQLiteConnection(String.Format(Properties.Settings.Default.ProjectDBConnection, System.IO.Path.Combine(ApplicationInfo.GetTempPath(""), DBFileName)), true))
            using (SQLiteCommand cmd = new SQLiteCommand(cnn))
            {
                cnn.Open();
                dbVersion = DBManagement.GetDBVersion(cmd);
            }
            return dbVersion;
        }

        /// <summary>
        /// Gets the version of the project database
        /// </summary>
        /// <param name="cmd">SQLite command which must currently have an open connection to the target project database</param>
        /// <returns>version as string</returns>
        public static string GetDBVersion(SQLiteCommand cmd)
        {
            string retVal = String.Empty;
            if (cmd != null)
            {
                // A missing DatabaseVersion column yields an empty string. Callers treat that as
                // an unversioned file.
                cmd.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = 'DBSettings' AND sql LIKE '%DatabaseVersion%';";
                retVal = cmd.ExecuteScalar().ToString();
                if (retVal == "1")
                {
                    cmd.CommandText = "SELECT DatabaseVersion FROM DBSettings;";
                    retVal = cmd.ExecuteScalar().ToString();
                }
                else // Assume first version of BEopt
                    retVal = String.Empty;
            }
            return retVal;
        }

        /// <summary>
        /// Determines the version of the project file
        /// </summary>
        /// <returns>Tuple:
        ///     VersionComparisonEnum
        ///         InvalidFile - An unrecognized format
        ///         Match - same versions
        ///         Upgradable - project version older than this version
        ///         Incompatible - project database newer than this application
        ///     String - the project version of the file</returns>
        public static Tuple<VersionComparisonEnum, string> IsDBVersionCompatibleAndProjFileValid(string OpenFile)
        {
            bool ProjectDBFound = false;
            string unzipPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
            CommonMethods.MkDirIfNotExists(unzipPath, 5, 1000, scriptRunnerLogger);
            string projectFilePath = String.Empty;
            try
            {
                // The root ends with a separator so that the prefix test below cannot match a
                // sibling folder whose name begins the same way.
                string unzipRoot = Path.GetFullPath(unzipPath);
                if (!unzipRoot.EndsWith(Path.DirectorySeparatorChar.ToString()))
                    unzipRoot += Path.DirectorySeparatorChar;
                using (ZipArchive archive = ZipFile.OpenRead(OpenFile))
                {
                    foreach (ZipArchiveEntry entry in archive.Entries)
                    {
                        if (entry.FullName.EndsWith(".Project.sqlite"))
                        {
                            string destinationPath = Path.GetFullPath(Path.Combine(unzipPath, entry.FullName));
                            // Entries whose resolved path falls outside the extraction folder are
                            // skipped, not extracted. Only the first matching entry inside the
                            // folder is used.
                            if (!destinationPath.StartsWith(unzipRoot, StringComparison.OrdinalIgnoreCase))
                                continue;
                            projectFilePath = entry.FullName;
                            ProjectDBFound = true;
                            projectFilePath = destinationPath;
                            entry.ExtractToFile(projectFilePath, true);
                            break;
                        }
                    }
                }
                // An archive with no ".Project.sqlite" entry, or any error opening or extracting
                // it, reports InvalidFile.
                if (!ProjectDBFound)
                    return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.InvalidFile, string.Empty);
            }
            catch
            {
                return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.InvalidFile, string.Empty);
            }
            try
            {
                string dbVersion = GetDBVersion(projectFilePath);
                // The extraction folder is deleted after the version is read. If GetDBVersion
                // throws, the catch block returns without deleting it.
                CommonMethods.DirDeleteIfExists(unzipPath, true, 5, 1000, scriptRunnerLogger);
                if (String.IsNullOrEmpty(dbVersion)) // Did not specify a version number in Settings table
                    return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.InvalidFile, string.Empty);
                // An exact string match is tested first. Otherwise CompareVersions sets the order:
                // older files are Upgradable and newer files are Incompatible.
                if (dbVersion == Application.ProductVersion)
                    return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.Match, dbVersion);
                if (CommonMethods.CompareVersions(dbVersion, Application.ProductVersion) < 0)
                    return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.Upgradable, dbVersion);
                if (CommonMethods.CompareVersions(dbVersion, Application.ProductVersion) > 0)
                    return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.Incompatible, dbVersion);
            }
            catch
            {
                return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.InvalidFile, string.Empty);
            }
            // one of the IFs above should have caught this..
            return Tuple.Create<VersionComparisonEnum, string>(VersionComparisonEnum.InvalidFile, string.Empty);
        }

        /// <summary>
        /// Retrieves the schema for all tables in the target database.
        /// </summary>
        /// <param name="cmd">SQLiteCommand that's connection DB will be queried</param>
        public static IDictionary<string, SQLTableInf> GetDBSchema(SQLiteCommand cmd)
        {
            IList<string> tables = new List<string>();
            IDictionary<string, SQLTableInf> DBInf = new Dictionary<string, SQLTableInf>();
            bool CloseConnectionFlag = false;

            if (cmd.Connection.State == System.Data.ConnectionState.Closed || cmd.Connection.State == System.Data.ConnectionState.Broken)
            {
                CloseConnectionFlag = true;
                cmd.Connection.Open();
            }
            // First check for views.  This code doesn't deal with them but exclude it explicitly.
            cmd.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE type = 'view'";
            cmd.Parameters.Clear();
            // Any view in the database stops schema loading with an exception.
            if (cmd.ExecuteScalar().ToString() != "0")
                throw new Exception("The application can't currently handle views and this database contains views.  Please add code to compare / deal with views.");

            // SQLite's internal sqlite_sequence table is left out, so it never appears among the
            // schema tables to order or copy.
            cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name <> 'sqlite_sequence';";
            cmd.Parameters.Clear();
            using (SQLiteDataReader dr = cmd.ExecuteReader())
            {
                if (dr.HasRows)
                {
                    while (dr.Read())
                    {
                        tables.Add(dr.GetString(0));
                    }
                }
            }
            foreach (string s in tables)
                DBInf.Add(new KeyValuePair<string, SQLTableInf>(s, new SQLTableInf(s, cmd)));

            // If this method opened the connection, it also closes and disposes it. For the shared
            // cached commands, the static fields still hold the disposed objects.
            if (CloseConnectionFlag)
                CloseConnection(ref cmd, true);

            return DBInf;
        }
    }
}
