/*
 * Reads one SQLite table's CREATE TABLE text from sqlite_master, parses it by string cutting into
 * column descriptions, and builds parameterized INSERT, UPDATE, UPDATE-with-new-key and DELETE
 * statements with matching parameter lists. SQLTableInf normalizes the statement, strips
 * constraint names, peels table-level constraints off the end, splits what remains at top-level
 * commas, and passes each column text with the table constraints to SQLColumn. SQLColumn peels
 * column clauses off from the right and sets key flags. Those flags decide the WHERE clauses and
 * which columns are inserted. A further method builds an INSERT ... SELECT that copies a table
 * from the MEASURESDB schema into main, and SQLSchemaDiscrepancy holds one reported schema
 * difference.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.IO.Compression;
using System.Security.Cryptography;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Parsed description of one table plus its prebuilt SQL; every value is computed once in the
    /// constructor and exposed read-only.
    /// </summary>
    public class SQLTableInf
    {
        private readonly string _tableName;
        /// <summary>
        /// Running ordinal handed to each SQLColumn; readonly still allows the constructor to
        /// increment it, so ordinals follow the order in which columnDefinitions enumerates the
        /// columns, starting at 0.
        /// </summary>
        private readonly int colOrdinal = 0;
        /// <summary>
        /// Scratch holder for the matching project table's columns, used only by
        /// GetEmptyProjectInitializationInsertStatement.
        /// </summary>
        private IList<SQLColumn> _tempColumns;
        /// <summary>
        /// True when any column is a PRIMARY KEY followed by AUTOINCREMENT; key columns are then
        /// left out of InsertSQL and InsertParams.
        /// </summary>
        internal bool KeyIsAutoNumber { get; private set; }
        public IList<SQLColumn> Columns { get; private set; }
        /// <summary>
        /// Trigger name mapped to its trimmed CREATE TRIGGER text.
        /// </summary>
        internal IDictionary<string, string> Triggers { get; private set; }
        internal string InsertSQL { get; private set; }
        internal string UpdateSQL { get; private set; }
        internal string UpdateWithNewIDSQL { get; private set; }
        internal string DeleteSQL { get; private set; }
        /// <summary>
        /// Each list holds one unvalued parameter per placeholder in the statement of the same
        /// name.
        /// </summary>
        internal IList<SQLiteParameter> InsertParams { get; private set; }
        internal IList<SQLiteParameter> UpdateParams { get; private set; }
        internal IList<SQLiteParameter> UpdateWithNewIDParams { get; private set; }
        internal IList<SQLiteParameter> DeleteParams { get; private set; }
        internal IList<string> PrimaryKeyColumnNames { get; private set; }

        /// <summary>
        /// The passed command must have an open connection; its CommandText and Parameters are
        /// overwritten by each query, so it is left holding the trigger query afterwards.
        /// </summary>
        internal SQLTableInf(string tableName, SQLiteCommand cmd)
        {
            // i first holds the position of a CONSTRAINT keyword, then the position of a
            // table-level PRIMARY KEY; uk, fk and ck hold the UNIQUE, FOREIGN KEY and CHECK
            // positions.
            int i, uk, fk, ck;
            string createTable = string.Empty;
            // Reused as a scratch string for text prefixes, constraint bodies and single column
            // definitions.
            string tableConstraints = string.Empty;
            IDictionary<string, string> tableConstraintDefns = new Dictionary<string, string>();
            IDictionary<string, string> columnDefinitions = new Dictionary<string, string>();

            Columns = new List<SQLColumn>();
            Triggers = new Dictionary<string, string>();
            InsertParams = new List<SQLiteParameter>();
            UpdateParams = new List<SQLiteParameter>();
            UpdateWithNewIDParams = new List<SQLiteParameter>();
            DeleteParams = new List<SQLiteParameter>();
            PrimaryKeyColumnNames = new List<string>();

            _tableName = tableName;

            // Get create table statement and parse it for the column definitions
            cmd.CommandText = "SELECT name, sql FROM sqlite_master WHERE type = 'table' AND name = @TableName";
            // Parameters are cleared because the same command object serves several queries; the
            // table name is bound rather than concatenated.
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@TableName", tableName));

            // Expecting a single row  
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                // An empty result or a failed first Read both mean the table was not found, and
                // both throw the same plain Exception.
                if (reader.HasRows)
                {
                    // Create table defn is requested table name exists
                    if (reader.Read())
                    {
                        // From here on createTable holds only the text inside the outer
                        // parentheses, e.g. "Id INTEGER PRIMARY KEY,Name TEXT NOT NULL".
                        createTable = ExtractColumnListFromCreateTableStatement(reader.GetString(1).Trim());
                    }
                    else
                    {
                        throw new Exception("The passed table name '" + tableName + "' does not exist in the '" + cmd.Connection.Database + "' database.");
                    }
                }
                else
                {
                    throw new Exception("The passed table name '" + tableName + "' does not exist in the '" + cmd.Connection.Database + "' database.");
                }
            }

            // See if there are any triggers on this table
            cmd.CommandText = "SELECT name, sql FROM sqlite_master WHERE type = 'trigger' AND name = @TableName";
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@TableName", tableName));
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // Keyed by trigger name; Dictionary.Add throws if the same name is
                        // returned twice.
                        Triggers.Add(reader.GetString(0), reader.GetString(1).Trim());
                    }
                }
            }

            // Remove unnecessary syntax and odd characters and white space
            createTable = createTable.Replace(" ON CONFLICT ROLLBACK ", " ");
            // Replace is case-sensitive and each pattern needs a space on both sides, so only
            // upper-case clauses followed by a space are removed.
            createTable = createTable.Replace(" ON CONFLICT ABORT ", " ");
            createTable = createTable.Replace(" ON CONFLICT IGNORE ", " ");
            createTable = createTable.Replace(" ON CONFLICT FAIL ", " ");
            createTable = createTable.Replace(" ON CONFLICT REPLACE ", " ");
            createTable = createTable.Replace(" PRIMARY KEY ASC ", " PRIMARY KEY ");
            createTable = createTable.Replace(" PRIMARY KEY DESC ", " PRIMARY KEY ");
            while (createTable.Contains("  "))
                createTable = createTable.Replace("  ", " ");

            // Remove any constraint names
            while (createTable.Contains(" CONSTRAINT "))
            {
                // " CONSTRAINT " is 12 characters, so i + 12 is the first character of the name.
                // For an unquoted name the text resumes at the space after it, e.g. "Id INTEGER
                // CONSTRAINT pk PRIMARY KEY" becomes "Id INTEGER PRIMARY KEY".
                i = createTable.IndexOf(" CONSTRAINT ");
                if (createTable.Substring(i + 12, 1) == "\"")
                {
                    tableConstraints = createTable.Substring(0, i);
                    createTable = tableConstraints + createTable.Substring(createTable.IndexOf("\"", i + 13));
                }
                else
                {
                    tableConstraints = createTable.Substring(0, i);
                    createTable = tableConstraints + createTable.Substring(createTable.IndexOf(" ", i + 13));
                }
            }
            while (createTable.Contains(",CONSTRAINT "))
            {
                // Table-level form: the comma is kept and the name plus its following space are
                // dropped, e.g. ",CONSTRAINT fk1 FOREIGN KEY(" becomes ",FOREIGN KEY(".
                i = createTable.IndexOf(",CONSTRAINT ");
                if (createTable.Substring(i + 12, 1) == "\"")
                {
                    tableConstraints = createTable.Substring(0, i + 1);
                    createTable = tableConstraints + createTable.Substring(createTable.IndexOf("\"", i + 13) + 1).TrimStart();
                }
                else
                {
                    tableConstraints = createTable.Substring(0, i + 1);
                    createTable = tableConstraints + createTable.Substring(createTable.IndexOf(" ", i + 13) + 1);
                }
            }
            while (createTable.Contains(" CONSTRAINT\""))
            {
                // Variant with the quoted name written straight after the keyword; i + 12 is just
                // past the opening quote, so the search finds the closing quote.
                i = createTable.IndexOf(" CONSTRAINT\"");
                tableConstraints = createTable.Substring(0, i);
                createTable = tableConstraints + createTable.Substring(createTable.IndexOf("\"", i + 12));
            }
            while (createTable.Contains(",CONSTRAINT\""))
            {
                // Comma variant: everything through the closing quote is dropped and leading
                // spaces are trimmed, leaving the constraint keyword right after the comma.
                i = createTable.IndexOf(",CONSTRAINT\"");
                tableConstraints = createTable.Substring(0, i + 1);
                createTable = tableConstraints + createTable.Substring(createTable.IndexOf("\"", i + 12) + 1).TrimStart();
            }

            // Extract any table constraints with their column names
            columnDefinitions.Clear();
            tableConstraintDefns.Clear();
            // Table constraints follow the columns, and normalization removed the spaces around
            // "," and "(", so these exact patterns mark them. Positions are found on an
            // upper-cased copy and used to cut the original text.
            i = createTable.ToUpper().LastIndexOf(",PRIMARY KEY(");
            uk = createTable.ToUpper().LastIndexOf(",UNIQUE(");
            fk = createTable.ToUpper().LastIndexOf(",FOREIGN KEY(");
            ck = createTable.ToUpper().LastIndexOf(",CHECK(");
            // All four indexes are -1 only when no table-level constraint is left. Each branch
            // cuts the text and searches again; only the primary key, which a table has once, is
            // set to -1. A second constraint of the same kind is appended, after a comma, to the
            // entry already present.
            while (i != -1 || uk != -1 || fk != -1 || ck != -1)
            {
                if (i > uk && i > fk && i > ck)
                {
                    // 13 is the length of ",PRIMARY KEY(" and the body runs to the last ")", e.g.
                    // ",PRIMARY KEY(A,B)" yields "A,B". The text is then cut at i so the next
                    // search only sees what lies before.
                    tableConstraints = createTable.Substring(i + 13);
                    tableConstraints = tableConstraints.Substring(0, tableConstraints.LastIndexOf(")"));
                    // Dictionary.Add throws if a PRIMARY KEY entry is already present.
                    tableConstraintDefns.Add("PRIMARY KEY", tableConstraints);
                    createTable = createTable.Substring(0, i);
                    i = -1;
                    uk = createTable.ToUpper().LastIndexOf(",UNIQUE(");
                    fk = createTable.ToUpper().LastIndexOf(",FOREIGN KEY(");
                    ck = createTable.ToUpper().LastIndexOf(",CHECK(");
                }
                else if (uk > fk && uk > ck)
                {
                    // 8 is the length of ",UNIQUE(".
                    tableConstraints = createTable.Substring(uk + 8);
                    tableConstraints = tableConstraints.Substring(0, tableConstraints.LastIndexOf(")"));
                    // Merged rather than added, so several UNIQUE constraints share one entry.
                    AddTableConstraint(tableConstraintDefns, "UNIQUE", tableConstraints);
                    createTable = createTable.Substring(0, uk);
                    i = createTable.ToUpper().LastIndexOf(",PRIMARY KEY(");
                    uk = createTable.ToUpper().LastIndexOf(",UNIQUE(");
                    fk = createTable.ToUpper().LastIndexOf(",FOREIGN KEY(");
                    ck = createTable.ToUpper().LastIndexOf(",CHECK(");
                }
                else if (fk > ck)
                {
                    // 13 is the length of ",FOREIGN KEY("; the body still runs to the last ")" of
                    // the remaining text.
                    tableConstraints = createTable.Substring(fk + 13);
                    tableConstraints = tableConstraints.Substring(0, tableConstraints.LastIndexOf(")"));
                    AddTableConstraint(tableConstraintDefns, "FOREIGN KEY", tableConstraints);
                    createTable = createTable.Substring(0, fk);
                    i = createTable.ToUpper().LastIndexOf(",PRIMARY KEY(");
                    uk = createTable.ToUpper().LastIndexOf(",UNIQUE(");
                    fk = createTable.ToUpper().LastIndexOf(",FOREIGN KEY(");
                    ck = createTable.ToUpper().LastIndexOf(",CHECK(");
                }
                else
                {
                    // 7 is the length of ",CHECK(".
                    tableConstraints = createTable.Substring(ck + 7);
                    tableConstraints = tableConstraints.Substring(0, tableConstraints.LastIndexOf(")"));
                    AddTableConstraint(tableConstraintDefns, "CHECK", tableConstraints);
                    createTable = createTable.Substring(0, ck);
                    i = createTable.ToUpper().LastIndexOf(",PRIMARY KEY(");
                    uk = createTable.ToUpper().LastIndexOf(",UNIQUE(");
                    fk = createTable.ToUpper().LastIndexOf(",FOREIGN KEY(");
                    ck = createTable.ToUpper().LastIndexOf(",CHECK(");
                }
            }

            // Split out the column definitions
            foreach (string colDef in SplitColumnDefinitions(createTable))
            {
                // A quoted name runs to the next quote and the rest is the definition. Otherwise
                // the name ends at the first space, e.g. "Name TEXT NOT NULL" gives "Name" and
                // "TEXT NOT NULL". An unquoted name with no following space makes IndexOf return
                // -1 and Substring throw, and a repeated name makes Add throw.
                tableConstraints = colDef.Trim();
                if (tableConstraints.Substring(0, 1) == "\"")
                {
                    columnDefinitions.Add(tableConstraints.Substring(1, tableConstraints.IndexOf("\"", 1) - 1),
                        tableConstraints.Substring(tableConstraints.IndexOf("\"", 1) + 1).Trim());
                }
                else
                {
                    columnDefinitions.Add(tableConstraints.Substring(0, tableConstraints.IndexOf(" ")).Trim(),
                        tableConstraints.Substring(tableConstraints.IndexOf(" ")).Trim());
                }
            }

            // Create the columns collection
            KeyIsAutoNumber = false;
            // Every column sees the full table-constraint map, so a column can be flagged by a
            // constraint declared after all columns.
            foreach (var kvp in columnDefinitions)
            {
                SQLColumn col = new SQLColumn(kvp, tableConstraintDefns, colOrdinal);
                if (col.IsAutoIncremented)
                    KeyIsAutoNumber = true;
                Columns.Add(col);
                colOrdinal++;
            }

            // Key names are kept in column order; composite keys give several names, and a table
            // with no key gives an empty list.
            PrimaryKeyColumnNames = Columns.Where(c => c.IsPrimaryKeyCol).Select(c => c.Name).ToList();

            // Generate the statements for inserting, updating and deleting
            string pkWhereClause = string.Join(" AND ", Columns.Where(c => c.IsPrimaryKeyCol).Select(c => c.Name + " = @" + c.Name).ToArray());
            string bkWhereClause = string.Join(" AND ", Columns.Where(c => c.IsBusinessKeyCol).Select(c => c.Name + " = @" + c.Name).ToArray());
            string setClause = string.Join(", ", Columns.Where(c => !c.IsPrimaryKeyCol).Select(c => c.Name + " = @" + c.Name).ToArray());
            // When every column is a key column the SET list would be empty, so each key is
            // assigned to itself, e.g. "A = @A, B = @B", which keeps the UPDATE syntactically
            // complete.
            if (setClause.Length == 0) setClause = pkWhereClause.Replace(" AND ", ", ");
            // Same list as setClause but without the fallback; the key assignments are appended
            // below.
            string setClauseWithNewKey = string.Join(", ", Columns.Where(c => !c.IsPrimaryKeyCol).Select(c => c.Name + " = @" + c.Name).ToArray());
            // With an autonumber key every primary key column is left out, so SQLite assigns the
            // key value.
            string insertColumnList = string.Join(", ", Columns.Where(c => !KeyIsAutoNumber || !c.IsPrimaryKeyCol).Select(c => c.Name).ToArray());
            string insertColumnValueList = string.Join(", ", Columns.Where(c => !KeyIsAutoNumber || !c.IsPrimaryKeyCol).Select(c => "@" + c.Name).ToArray());

            // The INSERT ... SELECT form lets a WHERE NOT EXISTS guard be appended, so a duplicate
            // row inserts nothing instead of failing. For T(A key, B unique, C) the result is
            // "INSERT INTO T(A, B, C) SELECT @A, @B, @C WHERE NOT EXISTS (SELECT 1 FROM T WHERE A
            // = @A) AND NOT EXISTS (SELECT 1 FROM T WHERE B = @B)".
            InsertSQL = "INSERT INTO " + _tableName + "(" + insertColumnList + ") SELECT " + insertColumnValueList;
            // An autonumber key is never supplied, so only the business-key guard can apply in
            // that case.
            if (PrimaryKeyColumnNames.Count > 0 && !KeyIsAutoNumber)
            {
                InsertSQL = InsertSQL + " WHERE NOT EXISTS (SELECT 1 FROM " + _tableName + " WHERE " + pkWhereClause + ")";
                if (!string.IsNullOrEmpty(bkWhereClause))
                    InsertSQL = InsertSQL + " AND NOT EXISTS (SELECT 1 FROM " + _tableName + " WHERE " + bkWhereClause + ")";
            }
            else if (!string.IsNullOrEmpty(bkWhereClause))
            {
                InsertSQL = InsertSQL + " WHERE NOT EXISTS (SELECT 1 FROM " + _tableName + " WHERE " + bkWhereClause + ")";
            }
            // Uses the same filter as insertColumnValueList, so parameters match the VALUES
            // placeholders one for one.
            foreach (SQLColumn c in Columns)
            {
                if (!KeyIsAutoNumber || !c.IsPrimaryKeyCol)
                {
                    InsertParams.Add(new SQLiteParameter("@" + c.Name));
                }
            }

            // One parameter per column covers both the SET and WHERE placeholders, since each name
            // such as @A is used in both places.
            UpdateSQL = "UPDATE " + _tableName + " SET " + setClause + " WHERE " + pkWhereClause;
            foreach (SQLColumn c in Columns)
            {
                UpdateParams.Add(new SQLiteParameter("@" + c.Name));
            }

            UpdateWithNewIDSQL = "UPDATE " + _tableName + " SET " + setClauseWithNewKey.ToString();
            foreach (string s in PrimaryKeyColumnNames)
            {
                // EndsWith(" SET ") is true only when there were no non-key columns, which avoids
                // a leading comma. With key Id and column Name the result is "UPDATE T SET Name =
                // @Name, Id = @NewId WHERE Id = @Id".
                UpdateWithNewIDSQL = UpdateWithNewIDSQL + (UpdateWithNewIDSQL.EndsWith(" SET ") ? string.Empty : ", ") + s + " = @New" + s;
            }
            UpdateWithNewIDSQL = UpdateWithNewIDSQL + " WHERE " + pkWhereClause;
            foreach (SQLColumn c in Columns)
            {
                UpdateWithNewIDParams.Add(new SQLiteParameter("@" + c.Name));
            }
            // The @New parameters follow all column parameters; @Name supplies the current key and
            // @NewName the replacement.
            foreach (string s in PrimaryKeyColumnNames)
            {
                UpdateWithNewIDParams.Add(new SQLiteParameter("@New" + s));
            }

            // Rows are deleted by primary key alone, so DeleteParams holds only the key
            // parameters.
            DeleteSQL = "DELETE FROM " + _tableName + " WHERE " + pkWhereClause;
            foreach (string s in PrimaryKeyColumnNames)
            {
                DeleteParams.Add(new SQLiteParameter("@" + s));
            }
        }

        /// <summary>
        /// Normalizes whitespace, removes spaces around commas and parentheses throughout the text,
        /// including string literals, and returns what lies between the opening parenthesis after
        /// the table name and the last ")". "CREATE TABLE T ( Id INTEGER , Name TEXT )" becomes
        /// "CREATE TABLE T(Id INTEGER,Name TEXT)" and then "Id INTEGER,Name TEXT".
        /// </summary>
        private string ExtractColumnListFromCreateTableStatement(string stmt)
        {
            int i1;
            int i2;
            int i3;

            // Remove ANY odd characters and reduce whitespace down to a single space
            stmt = stmt.Replace("\t", " ").Replace("\n", " ").Replace("\r", " ");
            while (stmt.Contains("  "))
                stmt = stmt.Replace("  ", " ");
            stmt = stmt.Replace(", ", ",");
            stmt = stmt.Replace(" ,", ",");
            stmt = stmt.Replace("( ", "(");
            stmt = stmt.Replace(" (", "(");
            stmt = stmt.Replace(") ", ")");
            stmt = stmt.Replace(" )", ")");

            // Extract just the column list from the defn
            i1 = stmt.IndexOf("\"");
            // i1 and i2 bracket the first quoted name and i3 is the first "(".
            i2 = stmt.IndexOf("\"", i1 + 1);
            i3 = stmt.IndexOf("(");

            // No quote at all, or a "(" before the first quote, means the first "(" opens the
            // column list.
            if ((i1 == -1) || (i3 < i1))
            {
                // Has plain text for for table name, no quotes
                stmt = stmt.Substring(i3 + 1);
                stmt = stmt.Substring(0, stmt.LastIndexOf(")"));
            }
            else
            {
                // Search resumes after the quoted table name, and i1 and i2 bracket the next
                // quoted text. The first "(" after the name is used unless it lies inside that
                // next quoted pair, in which case the search restarts after the pair.
                i3 = stmt.IndexOf("(", i2 + 1);
                i1 = stmt.IndexOf("\"", i2 + 1);
                i2 = stmt.IndexOf("\"", i1 + 1);
                if ((i1 == -1) || (i3 > i2) || (i3 < i1))
                {
                    // Table name is quoted, but not the columns
                    stmt = stmt.Substring(i3 + 1);
                    stmt = stmt.Substring(0, stmt.LastIndexOf(")"));
                }
                else
                {
                    // Both table name and column names are quoted
                    i3 = stmt.IndexOf("(", i2 + 1);
                    stmt = stmt.Substring(i3 + 1);
                    stmt = stmt.Substring(0, stmt.LastIndexOf(")"));
                }
            }
            return stmt;
        }

        /// <summary>
        /// Appends with a comma when the kind already exists. The main loop works from the end of
        /// the text, so ",UNIQUE(A,B),UNIQUE(C)" stores "C" first and then "C,A,B".
        /// </summary>
        private static void AddTableConstraint(IDictionary<string, string> tableConstraintDefns, string kind, string columns)
        {
            tableConstraintDefns[kind] = tableConstraintDefns.ContainsKey(kind) ? tableConstraintDefns[kind] + "," + columns : columns;
        }

        /// <summary>
        /// Splits only at commas outside quotes and parentheses, so "Price NUMERIC(10,2),Name TEXT"
        /// gives two parts. A doubled quote inside a literal closes and reopens it, giving the same
        /// result. Empty text yields one empty string.
        /// </summary>
        private static IList<string> SplitColumnDefinitions(string text)
        {
            List<string> parts = new List<string>();
            int depth = 0;
            int start = 0;
            char quote = '\0';
            for (int p = 0; p < text.Length; p++)
            {
                char ch = text[p];
                if (quote != '\0')
                {
                    if (ch == quote)
                        quote = '\0';
                }
                else if (ch == '\'' || ch == '"')
                    quote = ch;
                else if (ch == '(')
                    depth++;
                else if (ch == ')')
                    depth--;
                else if (ch == ',' && depth == 0)
                {
                    parts.Add(text.Substring(start, p - start));
                    start = p + 1;
                }
            }
            parts.Add(text.Substring(start));
            return parts;
        }

        /// <summary>
        /// Returns an empty string for DBSETTINGS, for a table missing from either the library or
        /// the project version info, or when any of this table's columns has no project column with
        /// the same case-insensitive name and DataType. Extra project columns do not prevent a
        /// match. Otherwise it copies matching rows from MEASURESDB into main, filtered for some
        /// tables.
        /// </summary>
        internal string GetEmptyProjectInitializationInsertStatement()
        {
            bool colMatch = false;
            string insertColumnList = string.Empty;
            string whereClause = string.Empty;
            string insertSQL = string.Empty;

            if (_tableName.ToUpper() == "DBSETTINGS")
                return string.Empty;

            if (DBManagement.CurrentVersionLibraryDBInfo.Keys.Contains(_tableName)
                && DBManagement.CurrentVersionProjectDBInfo.Keys.Contains(_tableName))
            {
                foreach (SQLColumn c in Columns)
                {
                    colMatch = false;
                    // Fetches the same project column list for each column; the key was checked
                    // above, so FirstOrDefault finds it.
                    _tempColumns = DBManagement.CurrentVersionProjectDBInfo.Where(p => p.Key == _tableName)
                                                                           .Select(p => p.Value.Columns).FirstOrDefault();
                    foreach (SQLColumn lc in _tempColumns)
                    {
                        if ((c.Name.ToUpper() == lc.Name.ToUpper()) && (c.DataType == lc.DataType))
                        {
                            colMatch = true;
                            break;
                        }
                    }
                    if (!colMatch)
                        return string.Empty;
                }
            }
            else
            {
                return string.Empty;
            }

            foreach (SQLColumn c in Columns)
            {
                // The same list is used on both sides, so source and target columns line up by
                // name.
                insertColumnList = insertColumnList + (string.IsNullOrEmpty(insertColumnList) ? string.Empty : ", ") + c.Name;
            }

            // "main" is SQLite's schema name for the primary database; MEASURESDB is the schema
            // name given to the source tables.
            insertSQL = "INSERT INTO main." + _tableName + "(" + insertColumnList + ") SELECT " + insertColumnList + " FROM MEASURESDB." + _tableName;

            whereClause = string.Empty;
            // Names are compared upper-cased and are distinct, so at most one filter applies;
            // other tables are copied whole.
            if (_tableName.ToUpper() == "OPTION")
            {
                whereClause = " WHERE IsNewProjectDefault = 1";
            }
            if (_tableName.ToUpper() == "PERFORMANCELEVEL" || _tableName.ToUpper() == "PHYSICALPROPERTY")
            {
                // Keeps only rows attached to an option flagged IsNewProjectDefault = 1.
                whereClause = " WHERE OptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1)";
            }
            if (_tableName.ToUpper() == "MEASURE")
            {
                // Each of the before and after options must be absent or a default option.
                whereClause = " WHERE (BeforeOptionGUID IS NULL OR BeforeOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1))";
                whereClause += " AND (AfterOptionGUID IS NULL OR AfterOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1))";
            }
            if (_tableName.ToUpper() == "ECONOMICPROPERTY")
            {
                // Keeps rows that have an ActionID, belong to a default option, or belong to a
                // measure that passes the Measure filter; the three tests are joined by OR.
                whereClause = " WHERE ActionID IS NOT NULL OR OptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1)";
                whereClause += " OR MeasureGUID IN (SELECT MeasureGUID FROM MEASURESDB.Measure ";
                whereClause += " WHERE (BeforeOptionGUID IS NULL OR BeforeOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1))";
                whereClause += " AND (AfterOptionGUID IS NULL OR AfterOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1)))";
            }
            if (_tableName.ToUpper() == "ECONOMICPROPERTYSELECTION")
            {
                // Keeps selections whose economic property passes the option or measure tests; the
                // ActionID test is not repeated here.
                whereClause = " WHERE EconomicPropertyGUID IN (SELECT EconomicPropertyGUID FROM MEASURESDB.EconomicProperty";
                whereClause += " WHERE OptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1)";
                whereClause += " OR MeasureGUID IN (SELECT MeasureGUID FROM MEASURESDB.Measure";
                whereClause += " WHERE (BeforeOptionGUID IS NULL OR BeforeOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1))";
                whereClause += " AND (AfterOptionGUID IS NULL OR AfterOptionGUID IN (SELECT OptionGUID FROM MEASURESDB.Option WHERE IsNewProjectDefault = 1))))";
            }
            return insertSQL + whereClause + ";";
        }
    }
    /// <summary>
    /// One parsed column: its name, type, key flags and clause texts, with empty strings where a
    /// clause is absent.
    /// </summary>
    public class SQLColumn
    {
        public string Name { get; private set; }
        internal SQLiteDataType DataType { get; private set; }
        internal bool IsNotNullable { get; private set; }
        public bool IsPrimaryKeyCol { get; private set; }
        internal bool IsAutoIncremented { get; private set; }
        public bool IsBusinessKeyCol { get; private set; }
        internal string Default { get; private set; }
        internal string ForeignKeyClause { get; private set; }
        internal string CheckConstraint { get; private set; }
        internal string Collation { get; private set; }
        public int ColumnOrdinal { get; private set; }

        /// <summary>
        /// Peels one clause per pass, taking the clause that starts furthest right, cutting the
        /// text there and searching the remainder again. "INTEGER NOT NULL DEFAULT 0" first yields
        /// Default "0", then IsNotNullable, leaving "INTEGER".
        /// </summary>
        internal SQLColumn(KeyValuePair<string, string> ColDefinition, IDictionary<string, string> TableConstraintDefs, int colOrdinal)
        {
            int i, pk, uk, co, fk, ck, def;
            string colDef = ColDefinition.Value.Trim();

            Name = ColDefinition.Key;
            // TEXT is the fallback. The case-sensitive prefix tests run on the full definition, so
            // "INTEGER" maps to INTEGER, while "VARCHAR(20)" or lower-case "int" stays TEXT.
            DataType = SQLiteDataType.TEXT;
            IsNotNullable = false;
            IsPrimaryKeyCol = false;
            IsAutoIncremented = false;
            IsBusinessKeyCol = false;
            Default = string.Empty;
            ForeignKeyClause = string.Empty;
            CheckConstraint = string.Empty;
            Collation = string.Empty;
            ColumnOrdinal = colOrdinal;
            
            if (colDef.StartsWith("INT"))
                DataType = SQLiteDataType.INTEGER;
            if (colDef.StartsWith("REAL") || colDef.StartsWith("NUMERIC"))
                DataType = SQLiteDataType.REAL;
            if (colDef.StartsWith("BLOB"))
                DataType = SQLiteDataType.BLOB;

            i = colDef.ToUpper().IndexOf(" NOT NULL");
            pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
            uk = colDef.ToUpper().IndexOf(" UNIQUE");
            co = colDef.ToUpper().IndexOf(" COLLATE ");
            fk = colDef.ToUpper().IndexOf(" REFERENCES ");
            ck = colDef.ToUpper().IndexOf(" CHECK(");
            // The parenthesized form is searched first; the spaced form is tried only when it is
            // absent.
            def = colDef.ToUpper().IndexOf(" DEFAULT(");
            if (def == -1)
                def = colDef.ToUpper().IndexOf(" DEFAULT ");

            while (i != -1 || pk != -1 || uk != -1 || co != -1 || fk != -1 || ck != -1 || def != -1)
            {
                // Missing clauses hold -1, so the branch taken is the one with the largest
                // position, meaning the clause nearest the end of the text.
                if (i > pk && i > uk && i > co && i > fk && i > ck && i > def)
                {
                    IsNotNullable = true;
                    colDef = colDef.Substring(0, i);
                    i = -1;
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else if (pk > uk && pk > co && pk > fk && pk > ck && pk > def)
                {
                    IsPrimaryKeyCol = true;
                    // colDef has only been cut from the right of the same trimmed text, so pk is
                    // also a valid position in ColDefinition.Value, where an AUTOINCREMENT already
                    // cut from colDef can still be found.
                    if (ColDefinition.Value.ToUpper().IndexOf(" AUTOINCREMENT", pk + 12) > 0)
                        IsAutoIncremented = true;
                    colDef = colDef.Substring(0, pk);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = -1;
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else if (uk > co && uk > fk && uk > ck && uk > def)
                {
                    // UNIQUE columns become business keys that feed the NOT EXISTS guard in
                    // InsertSQL.
                    IsBusinessKeyCol = true;
                    colDef = colDef.Substring(0, uk);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = -1;
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else if (co > fk && co > ck && co > def)
                {
                    // Takes everything after the keyword, e.g. " COLLATE NOCASE" yields "NOCASE".
                    Collation = colDef.Substring(co).Replace(" COLLATE ", string.Empty).Trim();
                    colDef = colDef.Substring(0, co);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = -1;
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else if (fk > ck && fk > def)
                {
                    // Keeps the target text, e.g. " REFERENCES Parent(Id)" yields "Parent(Id)".
                    ForeignKeyClause = colDef.Substring(fk).Replace(" REFERENCES ", string.Empty).Trim();
                    colDef = colDef.Substring(0, fk);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = -1;
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else if (ck > def)
                {
                    // " CHECK(x > 0)" becomes "x > 0)" and is then cut at its last ")", giving "x
                    // > 0".
                    CheckConstraint = colDef.Substring(ck).Replace(" CHECK(", string.Empty).Trim();
                    CheckConstraint = CheckConstraint.Substring(0, CheckConstraint.LastIndexOf(")")).Trim();
                    colDef = colDef.Substring(0, ck);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = -1;
                    def = colDef.ToUpper().IndexOf(" DEFAULT(");
                    if (def == -1)
                        def = colDef.ToUpper().IndexOf(" DEFAULT ");
                }
                else
                {
                    // " DEFAULT('abc')" becomes "('abc')"; outer parentheses are then removed,
                    // giving "'abc'".
                    Default = colDef.Substring(def).Replace(" DEFAULT", string.Empty).Trim();
                    if (Default.Substring(0, 1) == "(")
                        Default = Default.Substring(1, Default.LastIndexOf(")") - 1).Trim();
                    colDef = colDef.Substring(0, def);
                    i = colDef.ToUpper().IndexOf(" NOT NULL");
                    pk = colDef.ToUpper().IndexOf(" PRIMARY KEY");
                    uk = colDef.ToUpper().IndexOf(" UNIQUE");
                    co = colDef.ToUpper().IndexOf(" COLLATE ");
                    fk = colDef.ToUpper().IndexOf(" REFERENCES ");
                    ck = colDef.ToUpper().IndexOf(" CHECK(");
                    def = -1;
                }
            }
            // Table-level constraints are matched by whole name on the constraint text. A matching
            // FOREIGN KEY or CHECK replaces any column-level value and is prefixed with "TABLE
            // LEVEL: ".
            foreach (KeyValuePair<string, string> tableConstraint in TableConstraintDefs)
            {
                if (tableConstraint.Key == "PRIMARY KEY" && NamesColumn(tableConstraint.Value, Name))
                    IsPrimaryKeyCol = true;
                if (tableConstraint.Key == "UNIQUE" && NamesColumn(tableConstraint.Value, Name))
                    IsBusinessKeyCol = true;
                if (tableConstraint.Key == "FOREIGN KEY" && NamesColumn(tableConstraint.Value, Name))
                    ForeignKeyClause = "TABLE LEVEL: " + tableConstraint.Value;
                if (tableConstraint.Key == "CHECK" && NamesColumn(tableConstraint.Value, Name))
                    CheckConstraint = "TABLE LEVEL: " + tableConstraint.Value;
            }
        }

        /// <summary>
        /// Whole-word match: the name must not be preceded or followed by a word character, so "Id"
        /// matches in "Id,Name" but not in "ParentId". Regex.Escape keeps names with special
        /// characters literal.
        /// </summary>
        private static bool NamesColumn(string constraintText, string name)
        {
            return Regex.IsMatch(constraintText, @"(?<!\w)" + Regex.Escape(name) + @"(?!\w)");
        }

        public override string ToString()
        {
            return Name;
        }
    }
    /// <summary>
    /// Data holder for one reported difference; the optional arguments default to empty strings, so
    /// a table-level entry can pass only the table name and description.
    /// </summary>
    public class SQLSchemaDiscrepancy
    {
        public string TableName { get; private set; }
        public string ColumnOrTriggerName { get; private set; }
        public string ColumnPropertyName { get; private set; }
        public string ColumnPropertyOrTriggerOldValue { get; private set; }
        public string ColumnPropertyOrTriggerCurrentValue { get; private set; }
        public string DiscrepancyDescription { get; private set; }

        internal SQLSchemaDiscrepancy(string tableName, string discrepancyDescription, string colOrTrigName = "", string colPropName = "",
                                      string ColPropOrTrigOldVal = "", string ColPropOrTrigCurVal = "")
        {
            TableName = tableName;
            ColumnOrTriggerName = colOrTrigName;
            ColumnPropertyName = colPropName;
            ColumnPropertyOrTriggerOldValue = ColPropOrTrigOldVal;
            ColumnPropertyOrTriggerCurrentValue = ColPropOrTrigCurVal;
            DiscrepancyDescription = discrepancyDescription;
        }
    }
}
