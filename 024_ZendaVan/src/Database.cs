/*
 * Wraps a single SQL Server Compact database file and one shared connection. On first Open it
 * creates the file and its schema. When opening fails with a format error, it upgrades the
 * older-format file. It also offers helpers that build and run SQL on that connection. Subclasses
 * supply the schema by overriding GetCreateTableSQL and GetCreateIndexSQL, and can run
 * parameterised statements through Exec and Select. The string-built record helpers check the
 * connection state and return false, null or 0 when it is not open, while Exec and Select let
 * provider exceptions through to the caller.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.IO;

namespace ZendaVan
{
    public class Database
    {
        #region Private fields

        /// <summary>
        /// Path of the database file, used for the connection string and by Exists and
        /// DeleteDatabase.
        /// </summary>
        private string Filename;
        /// <summary>
        /// Built once from Filename in the constructor; the SqlCeEngine instances that create and
        /// upgrade the file reuse it.
        /// </summary>
        private string ConnectionStr;

        /// <summary>
        /// The one connection every command and adapter runs on; after a successful Open it stays
        /// open across calls until Close or DeleteDatabase.
        /// </summary>
        SqlCeConnection Connection;

        #endregion


        public Database(string dbFilename)
        {
            Filename = dbFilename;
            // The filename is wrapped in single quotes, so the whole path is taken as the data
            // source.
            ConnectionStr = "Data Source='" + Filename + "';";
            // Nothing is opened or created here; the file may not exist until Open runs.
            Connection = new SqlCeConnection();
            Connection.ConnectionString = ConnectionStr;
        }


        /// <summary>
        /// Returns true when the connection ends up open. A missing file is created and filled with
        /// the subclass schema. If any schema statement fails, the remaining statements still run,
        /// but the connection is left closed and false is returned. The new file stays on disk, so
        /// a later Open sees it as existing and skips the schema step.
        /// </summary>
        public bool Open()
        {
            bool success = true;

            try
            {
                if (!this.Exists())
                {
                    // CreateDatabase writes the empty file, and the engine is disposed before the
                    // connection opens it.
                    SqlCeEngine engine = new SqlCeEngine(ConnectionStr);

                    engine.CreateDatabase();
                    engine.Dispose();

                    // The schema statements go through ExecuteCmd, which needs this shared
                    // connection open.
                    Connection.Open();

                    string cmdStr = GetCreateTableSQL();
                    if (cmdStr.Length > 0)
                    {
                        // Statements are split on every ';', so the script must not contain a
                        // semicolon inside a statement, for example within a string literal.
                        foreach (string cmd in cmdStr.Split(';'))
                        {
                            if (!this.ExecuteCmd(cmd))
                            {
                                success = false;
                            }
                        }
                    }

                    // Index statements run only after every table statement, so they can refer to
                    // the new tables.
                    cmdStr = GetCreateIndexSQL();
                    if (cmdStr.Length > 0)
                    {
                        foreach (string cmd in cmdStr.Split(';'))
                        {
                            if (!this.ExecuteCmd(cmd))
                            {
                                success = false;
                            }
                        }
                    }

                    // Closed here and reopened below, so both the new-file and existing-file paths
                    // end on the same Open call.
                    Connection.Close();
                }

                if (success)
                {
                    Connection.Open();
                }
            }
            catch (SqlCeInvalidDatabaseFormatException)
            {
                //
                // Database was created with earlier version, upgrade to latest
                //
                success = this.UpgradeAndOpen();
            }
            catch (Exception)
            {
                // Any other error is reported only as false and the exception itself is discarded.
                success = false;
            }

            return success;
        }


        /// <summary>
        /// Converts the file in place to the engine's current format and then opens the shared
        /// connection; any error is returned as false.
        /// </summary>
        private bool UpgradeAndOpen()
        {
            bool success = true;

            try
            {
                //
                // Upgrade the database and open it
                //
                SqlCeEngine engine = new SqlCeEngine(ConnectionStr);
                engine.Upgrade();
                engine.Dispose();

                Connection.Open();
            }
            catch (Exception)
            {
                success = false;
            }

            return success;
        }


        public bool IsOpen()
        {
            // Only the Open state counts; Closed, Connecting or Broken all give false.
            return Connection.State == System.Data.ConnectionState.Open;
        }


        /// <summary>
        /// Returns false only when Close throws.
        /// </summary>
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
        /// Runs one non-query statement on the shared connection and turns any failure into false,
        /// including a closed connection or invalid SQL; the affected row count is not returned.
        /// </summary>
        public bool ExecuteCmd(string sql)
        {
            try
            {
                SqlCeCommand cmd = new SqlCeCommand(sql, Connection);
                cmd.CommandType = System.Data.CommandType.Text;
                cmd.ExecuteNonQuery();
                cmd.Dispose();
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Runs a parameterised non-query and returns the row count from ExecuteNonQuery; unlike
        /// ExecuteCmd, errors propagate to the caller.
        /// </summary>
        protected int Exec(string sql, params object[] values)
        {
            using (SqlCeCommand cmd = Command(sql, values))
                return cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs a parameterised query and loads every result row into a new DataTable; the reader
        /// and command are disposed before the table is returned.
        /// </summary>
        protected DataTable Select(string sql, params object[] values)
        {
            DataTable table = new DataTable();
            using (SqlCeCommand cmd = Command(sql, values))
            using (IDataReader r = cmd.ExecuteReader())
                table.Load(r);
            return table;
        }

        /// <summary>A command whose values are given as parameters @p0, @p1, ...</summary>
        SqlCeCommand Command(string sql, object[] values)
        {
            SqlCeCommand cmd = new SqlCeCommand(sql, Connection);
            // Values are bound by position, so values[0] becomes @p0 and values[1] becomes @p1.
            // For example, Exec("DELETE FROM t WHERE id=@p0 AND d<@p1", 7, someDate) binds 7 as
            // Int32 and someDate as DateTime.
            for (int i = 0; i < values.Length; i++)
            {
                // A null value is sent as DBNull.Value so it reaches the database as SQL NULL.
                SqlCeParameter p = new SqlCeParameter("@p" + i, values[i] ?? DBNull.Value);
                // Only DateTime and int get an explicit DbType; values of any other type keep the
                // type the parameter infers from the value.
                if (values[i] is DateTime)
                    p.DbType = DbType.DateTime;
                else if (values[i] is int)
                    p.DbType = DbType.Int32;
                cmd.Parameters.Add(p);
            }
            return cmd;
        }

        /// <summary>
        /// Subclasses return ';'-separated CREATE TABLE statements, which run once when Open
        /// creates the file; the empty default creates no tables.
        /// </summary>
        protected virtual string GetCreateTableSQL() { return ""; }


        /// <summary>
        /// Works like GetCreateTableSQL but for index statements, which run after the tables.
        /// </summary>
        protected virtual string GetCreateIndexSQL() { return ""; }


        /// <summary>
        /// Inserts one row from SQL literal text given in table column order. The text goes into
        /// the statement unchanged, so string values must already be quoted.
        /// </summary>
        public bool AddRecord(string table, string fieldDataCSV)
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                return false;
            }

            string cmdString = "INSERT INTO " + table + " VALUES (" + fieldDataCSV + ")";

            return ExecuteCmd(cmdString);
        }


        public DataSet GetRecords(string table, string condition, string order)
        {
            return GetNRecords(table, condition, order, 0);
        }


        /// <summary>
        /// Returns all columns of matching rows in a DataSet table named "selection", or null when
        /// the connection is not open. condition and order are raw SQL fragments, appended after
        /// WHERE and ORDER BY only when they are non-empty.
        /// </summary>
        public DataSet GetNRecords(string table, string condition, string order, int limit)
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                return null;
            }

            string sql = "SELECT * FROM " + table;

            if (!string.IsNullOrEmpty(condition))
            {
                sql += " WHERE ";
                sql += condition;
            }

            if (!string.IsNullOrEmpty(order))
            {
                sql += " ORDER BY ";
                sql += order;
            }

            SqlCeDataAdapter adapter = new SqlCeDataAdapter(sql, Connection);

            DataSet ds = new DataSet();
            ds.Tables.Add("selection");

            //
            // Retrieve the required number of rows from the database
            //
            if (limit > 0)
			{
				// Fills from record 0 with at most limit rows, so limit 5 with 20 matches loads
				// the first 5 in ORDER BY order. A limit of 0 or less loads every row.
				adapter.Fill(ds, 0, limit, "selection");
			}
			else
			{
				adapter.Fill(ds, "selection");
			}

            // The DataSet is disconnected, so it stays usable after the command and adapter are
            // disposed.
            adapter.SelectCommand.Dispose();
            adapter.Dispose();

            return ds;
        }


        public bool UpdateRecords(string table, string condition, string columnSetAndDataCSV)
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                return false;
            }            

            // WHERE is always appended, so condition must be a non-empty SQL condition;
            // columnSetAndDataCSV is the raw assignment list, such as name='x', age=3.
            string cmd = "UPDATE " + table + " SET " + columnSetAndDataCSV + " WHERE " + condition;

            return ExecuteCmd(cmd);
        }


        /// <summary>
        /// A null or empty condition deletes every row of the table.
        /// </summary>
        public bool DeleteRecords(string table, string condition)
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                return false;
            }

            string cmd = "DELETE FROM " + table;
            if (!string.IsNullOrEmpty(condition))
            {
                cmd += (" WHERE " + condition);
            }                        
            
            return ExecuteCmd(cmd);
        }


        /// <summary>
        /// Returns COUNT(expression) as an int, so expression "*" counts all matching rows. It
        /// returns 0 both when the connection is closed and when the result cannot be read or
        /// converted.
        /// </summary>
        public int CountRecords(string table, string expression, string condition)
        {
            if (Connection.State != System.Data.ConnectionState.Open)
            {
                return 0;
            }

            string sql = "SELECT COUNT(" + expression + ") FROM " + table;
            if (!string.IsNullOrEmpty(condition))
            {
                sql += (" WHERE " + condition);
            }

            SqlCeDataAdapter adapter = new SqlCeDataAdapter(sql, Connection);

            DataSet ds = new DataSet();
            ds.Tables.Add("selection");                       
            adapter.Fill(ds, "selection");

            adapter.SelectCommand.Dispose();
            adapter.Dispose();

            int count = 0;
            if (ds != null)
            {
                System.Data.DataTableReader reader = null;
                try
                {
                    reader = ds.CreateDataReader();
                    if ((reader != null) && reader.Read())
                    {
                        // The first column of the first row is converted through its string form.
                        count = Convert.ToInt32(reader[0].ToString());
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    if (reader != null)
                    {
                        reader.Close();
                    }
                    ds.Dispose();
                }
            }

            return count;
        }


        /// <summary>
        /// The connection is closed before the file is removed; File.Delete does not fail when the
        /// file is already missing.
        /// </summary>
        public void DeleteDatabase()
        {
            if (Connection.State == System.Data.ConnectionState.Open)
            {
                this.Close();
            }

            File.Delete(Filename);
        }


        /// <summary>
        /// Checks only that the file is present, not that it is a valid database; Open uses this to
        /// decide whether to create the schema.
        /// </summary>
        public bool Exists()
        {
            return File.Exists(Filename);
        }
    }
}
