/*
 * Wraps one SQL Server Compact connection to a database file and builds SQL text by joining
 * strings for insert, select, update, delete and count. Open creates the file on first use, runs
 * the subclass's table and index scripts piece by piece, and then opens the connection; a file in
 * an invalid format is upgraded and then opened. FileHistoryDB supplies the schema and keeps one
 * row per filename and sheet index, holding column and row totals, with the table capped at
 * MAX_RECORDS rows. The record methods need an already open connection and otherwise return false,
 * null or 0, so callers open before them and close after.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.IO;

namespace QuaneRexSSViewer
{
    public class Database
    {
        /// <summary>
        /// The connection string only quotes the file path; the connection is created here but
        /// stays closed until Open.
        /// </summary>
        public Database(string dbFilename)
        {
            Filename      = dbFilename;
            ConnectionStr = "Data Source='" + Filename + "';";

            Connection = new SqlCeConnection();
            Connection.ConnectionString = ConnectionStr;
        }

        public bool Open()
        {
            bool bResult = true;
            try
            {
                // Only a missing file gets the schema. The connection is opened for the scripts
                // and closed again, then reopened below only if every statement succeeded. After a
                // failure the file still exists, so a later Open skips creation.
                if (!Exists())
                {
                    var engine = new SqlCeEngine(ConnectionStr);
                    engine.CreateDatabase();
                    engine.Dispose();

                    Connection.Open();

                    var sql = GetCreateTableSQL();
                    if (sql.Length > 0)
                    {
                        // Each piece split on ';' runs as its own command. FileHistoryDB's scripts
                        // contain no ';', so each runs as a single command.
                        var splitSql = sql.Split(';');
                        foreach (var s in splitSql) if (!ExecuteCmd(s)) bResult = false;
                    }
                    sql = GetCreateIndexSQL();
                    if (sql.Length > 0)
                    {
                        var splitSql = sql.Split(';');
                        foreach (var s in splitSql) if (!ExecuteCmd(s)) bResult = false;
                    }
                    Connection.Close();
                }
                if (bResult) Connection.Open();
            }
            catch (SqlCeInvalidDatabaseFormatException)
            {
                bResult = UpgradeAndOpen();
            }
            catch (Exception)
            {
                bResult = false;
            }
            return bResult;
        }

        /// <summary>
        /// Returns false if the upgrade or the open throws, leaving the connection closed.
        /// </summary>
        private bool UpgradeAndOpen()
        {
            bool bResult = true;
            try
            {
                var engine = new SqlCeEngine(ConnectionStr);
                engine.Upgrade();
                engine.Dispose();

                Connection.Open();
            }
            catch (Exception)
            {
                bResult = false;
            }
            return bResult;
        }

        public bool IsOpen()
        {
            return Connection.State == ConnectionState.Open;
        }

        public bool Close()
        {
            try
            {
                Connection.Close();
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Any exception from creating or running the command makes this return false; true means
        /// the statement ran.
        /// </summary>
        public bool ExecuteCmd(string sql)
        {
            try
            {
                var cmd = new SqlCeCommand(sql, Connection);
                cmd.CommandType = CommandType.Text;
                cmd.ExecuteNonQuery();
                cmd.Dispose();
            }
            catch (Exception e)
            {
                return e == null;
            }
            return true;
        }

        /// <summary>
        /// Subclasses return the schema script here; with the empty default, Open creates a
        /// database with no tables.
        /// </summary>
        protected virtual string GetCreateTableSQL()
        {
            return "";
        }

        protected virtual string GetCreateIndexSQL()
        {
            return "";
        }

        /// <summary>
        /// fieldDataCSV goes verbatim inside the parentheses, and table may carry a column list, as
        /// FileHistoryDB passes "SSViewerFileHistory(Filename, SheetIdx, ColTtl, RowTtl)".
        /// </summary>
        public bool AddRecord(string table, string fieldDataCSV)
        {
            if (Connection.State != ConnectionState.Open) return false;

            string sql = "INSERT INTO " + table + " VALUES (" + fieldDataCSV + ")";
            return ExecuteCmd(sql);
        }

        public DataSet GetRecords(string table, string condition, string order)
        {
            return GetNRecords(table, condition, order, 0);
        }

        /// <summary>
        /// Returns null when the connection is closed. Rows always land in a table named
        /// "selection". A positive limit fills at most that many rows starting from the first; 0 or
        /// a negative limit fills all of them.
        /// </summary>
        public DataSet GetNRecords(string table, string condition, string order, int limit)
        {
            if (Connection.State != ConnectionState.Open) return null;

            string sql = "SELECT * FROM " + table;
            if (!String.IsNullOrEmpty(condition))
            {
                sql += " WHERE ";
                sql += condition;
            }
            if (!String.IsNullOrEmpty(order))
            {
                sql += " ORDER BY ";
                sql += order;
            }

            var adapter = new SqlCeDataAdapter(sql, Connection);
            var ds = new DataSet();
            ds.Tables.Add("selection");

            if (limit > 0)
                adapter.Fill(ds, 0, limit, "selection");
            else
                adapter.Fill(ds, "selection");
            adapter.SelectCommand.Dispose();
            adapter.Dispose();

            return ds;
        }

        /// <summary>
        /// WHERE is always appended, so condition must be a non-empty predicate.
        /// </summary>
        public bool UpdateRecords(string table, string condition, string columnSetAndDataCSV)
        {
            if (Connection.State != ConnectionState.Open) return false;

            string sql = "UPDATE " + table + " SET " + columnSetAndDataCSV + " WHERE " + condition;
            return ExecuteCmd(sql);
        }

        /// <summary>
        /// A null or empty condition deletes every row of the table.
        /// </summary>
        public bool DeleteRecords(string table, string condition)
        {
            if (Connection.State != ConnectionState.Open) return false;

            string sql = "DELETE FROM " + table;
            if (!String.IsNullOrEmpty(condition))
            {
                sql += " WHERE " + condition;
            }
            return ExecuteCmd(sql);
        }

        /// <summary>
        /// The count is taken from the first column of the first row through its string form; a
        /// closed connection or a failed read gives 0.
        /// </summary>
        public int CountRecords(string table, string expression, string condition)
        {
            if (Connection.State != ConnectionState.Open) return 0;

            string sql = "SELECT COUNT(" + expression + ") FROM " + table;
            if (!String.IsNullOrEmpty(condition))
            {
                sql += " WHERE " + condition;
            }

            var adapter = new SqlCeDataAdapter(sql, Connection);
            var ds = new DataSet();
            ds.Tables.Add("selection");
            adapter.Fill(ds, "selection");
            adapter.SelectCommand.Dispose();
            adapter.Dispose();
            int count = 0;
            if (ds != null)
            {
                DataTableReader reader = null;
                try
                {
                    reader = ds.CreateDataReader();
                    if (reader != null && reader.Read())
                    {
                        count = Convert.ToInt32(reader[0].ToString());
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    if (reader != null) reader.Close();
                    ds.Dispose();
                }
            }
            return count;
        }

        /// <summary>
        /// The connection is closed first so the file can be deleted.
        /// </summary>
        public void DeleteDatabase()
        {
            if (Connection.State == ConnectionState.Open)
                Close();

            File.Delete(Filename);
        }

        public bool Exists()
        {
            return File.Exists(Filename);
        }

        private string Filename;
        private string ConnectionStr;
        private SqlCeConnection Connection;
    }

    class FileHistoryDB : Database
    {
        /// <summary>
        /// The database file is ssviewer.sdf inside the folder given by Pronto.Strings.Pathes.User.
        /// </summary>
        public FileHistoryDB():
            base(Path.Combine(Pronto.Strings.Pathes.User, "ssviewer.sdf"))
        {
        }

        /// <summary>
        /// Builds one statement, e.g. "CREATE TABLE SSViewerFileHistory(Id int IDENTITY(1,1) NOT
        /// NULL UNIQUE,Filename nvarchar(510),SheetIdx int,ColTtl int,RowTtl int,PRIMARY KEY
        /// (Id))". Id is generated by the database.
        /// </summary>
        protected override string GetCreateTableSQL()
        {
            string sql = "CREATE TABLE " + Table;
            sql += "(";
            sql += FieldId + " int IDENTITY(1,1) NOT NULL UNIQUE,";
            sql += FieldFilename + " nvarchar(510),";
            sql += FieldSheetIdx + " int,";
            sql += FieldColTtl + " int,";
            sql += FieldRowTtl + " int,";
            sql += "PRIMARY KEY (" + FieldId + ")";
            sql += ")";
            return sql;
        }

        /// <summary>
        /// Indexes Filename because every lookup in GetRecords filters on it.
        /// </summary>
        protected override string GetCreateIndexSQL()
        {
            string sql = "CREATE INDEX FilenameIndex ON ";
            sql += Table;
            sql += " (";
            sql += FieldFilename;
            sql += ")";
            return sql;
        }

        /// <summary>
        /// With doOpen true the connection is opened and closed around the query, and null comes
        /// back if opening fails. Update passes false because it already holds the connection.
        /// Single quotes are doubled, so a.b's.xls becomes 'a.b''s.xls'. Rows come back sorted by
        /// sheet index.
        /// </summary>
        public DataSet GetRecords(string filename, bool doOpen)
        {
            if (doOpen && !Open()) return null;

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append(FieldFilename); sb.Append(" = '"); sb.Append(filename == null ? null : filename.Replace("'", "''")); sb.Append("'");
            var ds = GetRecords(Table, sb.ToString(), FieldSheetIdx);
            if (doOpen) Close();

            return ds;
        }

        /// <summary>
        /// Opens the connection once for the lookup, update, trimming and insert, and closes it at
        /// the end.
        /// </summary>
        public void Update(string filename, int shtIdx, int colTtl, int rowTtl)
        {
            if (!Open()) return;

            bool bNeedAdd = false;
            var ds = GetRecords(filename, false);
            if (ds != null)
            {
                DataTableReader reader = ds.CreateDataReader();
                if (reader == null)
                {
                    ds.Dispose();
                    Close();
                    return;
                }

                // The first row whose sheet index matches gets its totals overwritten and the loop
                // stops; bNeedAdd set to true means a row was found and no insert is done.
                while (reader.Read())
                {
                    int    id  = Convert.ToInt32 (reader[FieldId].ToString());
                    int sheetIdx = Convert.ToInt32 (reader[FieldSheetIdx].ToString());
                    if (sheetIdx == shtIdx)
                    {
                        System.Text.StringBuilder sb = new System.Text.StringBuilder();
                        sb.Append(FieldColTtl); sb.Append(" = '"); sb.Append(colTtl); sb.Append("', ");
                        sb.Append(FieldRowTtl); sb.Append(" = '"); sb.Append(rowTtl); sb.Append("'");
                        UpdateRecords(Table, FieldId + " = '" + id.ToString() + "'", sb.ToString());
                        bNeedAdd = true;
                        break;
                    }
                }
                reader.Close();
                ds.Dispose();
            }

            // No row for this filename and sheet exists, so the table is trimmed if full and a new
            // row is added.
            if (!bNeedAdd)
            {
                int count = CountRecords(Table, "*", null);
                if (count >= MAX_RECORDS)
                {
                    // Rows are read newest first by Id. The for loop skips the newest MAX_RECORDS
                    // - 1 rows and the while loop deletes the rest. With 1000 rows, 999 are kept
                    // and 1 is deleted, so the insert brings the total back to 1000. With 1005
                    // rows, 6 are deleted.
                    ds = GetRecords(Table, null, FieldId + " DESC");
                    if (ds != null)
                    {
                        DataTableReader reader = ds.CreateDataReader();
                        if (reader != null)
                        {
                            for (int i = 0; i < MAX_RECORDS -1; i++)
                                if (!reader.Read()) break;

                            while (reader.Read())
                            {
                                int id = Convert.ToInt32(reader[FieldId].ToString());
                                DeleteRecords(Table, FieldId + " = '" + id.ToString() + "'");
                            }
                            reader.Close();
                        }
                        ds.Dispose();
                    }
                }

                // Listing the columns leaves out Id, so the database generates it.
                System.Text.StringBuilder sbh = new System.Text.StringBuilder();
                sbh.Append(Table); sbh.Append("(");
                sbh.Append(FieldFilename); sbh.Append(", "); sbh.Append(FieldSheetIdx); sbh.Append(", ");
                sbh.Append(FieldColTtl); sbh.Append(", "); sbh.Append(FieldRowTtl); sbh.Append(")");

                System.Text.StringBuilder sbd = new System.Text.StringBuilder();
                // The filename gets its quotes doubled as in GetRecords. The numbers are written
                // as quoted literals, the same way the update statement writes them.
                sbd.Append("'"); sbd.Append(filename == null ? null : filename.Replace("'", "''")); sbd.Append("', '"); sbd.Append(shtIdx); sbd.Append("', '");
                sbd.Append(colTtl); sbd.Append("', '"); sbd.Append(rowTtl); sbd.Append("'");
                AddRecord(sbh.ToString(), sbd.ToString());
            }

            Close();
        }

        private static string Table = "SSViewerFileHistory";
        public static string FieldId = "Id";
        public static string FieldFilename = "Filename";
        public static string FieldSheetIdx = "SheetIdx";
        public static string FieldColTtl = "ColTtl";
        public static string FieldRowTtl = "RowTtl";

        /// <summary>
        /// Upper bound on rows kept in the history table, enforced only when Update inserts a new
        /// row.
        /// </summary>
        private static int MAX_RECORDS = 1000;
    }
}
