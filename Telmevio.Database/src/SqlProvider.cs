/*
 * Runs SQL through one ADO.NET connection and one reusable command, built for SQL Server, MySQL,
 * OLE DB or ODBC as chosen at construction. Each execute method opens the connection if it is not
 * already open, points the shared command at it and sets the query text. ExecuteQuery and
 * ExecuteNonQuery close the connection afterwards, while ExecuteScalar leaves it open for the next
 * call. Parameters from AddParameter stay on the shared command and apply to every later execution
 * until cleared, as GetTables and GetFields do in their finally blocks. Failures are logged and
 * rethrown wrapped in a plain Exception, except in Connect, which returns false unless
 * ThrowExceptions is set.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Telmevio.Common;
using log4net;
using MySql.Data.MySqlClient;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data.Odbc;

namespace Telmevio.Database
{
    #region enumerations

    /// <summary>
    /// Selects which provider classes the constructor creates; GetTables and GetFields return null
    /// for OleDb and Odbc.
    /// </summary>
    public enum DatabaseType
    {
        [EnumDescription("MS SQL Server")]
        SqlServer,

        [EnumDescription("MySQL Server")]
        MySql,

        [EnumDescription("OleDB Connection")]
        OleDb,

        [EnumDescription("ODBC Connection")]
        Odbc
    }

    #endregion

    public class SqlProvider : IDisposable
    {
        private DatabaseType _databaseType;
        private DbConnection _connection;
        /// <summary>
        /// Shared by every execute method, so its text and parameters carry over between calls, and
        /// concurrent calls on one instance would overwrite each other's query and parameters.
        /// </summary>
        private DbCommand _command;
        private static readonly ILog _Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Read only by Connect; the execute methods wrap and rethrow their errors whatever this
        /// holds.
        /// </summary>
        private bool _throwExceptions = false;

        /// <summary>
        /// Creates the connection without opening it; it opens on the first Connect or execute
        /// call.
        /// </summary>
        public SqlProvider(DatabaseType databaseType, string connectionString)
        {
            try
            {
                _databaseType = databaseType;
                switch (databaseType)
                {
                    case DatabaseType.SqlServer:
                        _connection = new SqlConnection(connectionString);
                        _command = new SqlCommand();
                        break;
                    case DatabaseType.MySql:
                        _connection = new MySqlConnection(connectionString);
                        _command = new MySqlCommand();
                        break;
                    case DatabaseType.OleDb:
                        _connection = new OleDbConnection(connectionString);
                        _command = new OleDbCommand();
                        break;
                    case DatabaseType.Odbc:
                        _connection = new OdbcConnection(connectionString);
                        _command = new OdbcCommand();
                        break;
                    default:
                        throw new ArgumentOutOfRangeException("databaseType");
                }
            }
            catch (Exception ex)
            {
                // Rethrows with the message only, so an unknown databaseType reaches callers as a
                // plain Exception rather than ArgumentOutOfRangeException, with the inner
                // exception dropped.
                throw new Exception(ex.Message);
            }
        }

        public bool ThrowExceptions
        {
            get
            {
                return _throwExceptions;
            }

            set
            {
                _throwExceptions = value;
            }
        }

        /// <summary>
        /// An already open connection returns true without a further Open call, which lets
        /// ExecuteScalar's open connection be reused.
        /// </summary>
        public bool Connect()
        {
            try
            {
                if (_connection.State != ConnectionState.Open)
                    _connection.Open();

                return true;
            }
            catch (Exception e)
            {
                _Log.Error("Unable to connect to databasesystem: " + e.Message, e);

                // With ThrowExceptions set, the original exception is rethrown unchanged, not
                // wrapped as elsewhere.
                if (_throwExceptions)
                    throw;
                else
                    return false;
            }
        }

        /// <summary>
        /// Both catch blocks do the same thing: log, then wrap the error in a plain Exception that
        /// keeps the original as inner exception.
        /// </summary>
        public void Disconnect()
        {
            try
            {
                if (_connection != null)
                    _connection.Close();
            }
            catch (DbException e)
            {
                _Log.Error("Unable to disconnect from databasesystem: " + e.Message, e);
                throw new Exception(e.Message, e);
            }
            catch (Exception e)
            {
                _Log.Error("Unable to disconnect from databasesystem: " + e.Message, e);
                throw new Exception(e.Message, e);
            }
        }

        public string ExecuteScalar(string query, string defaultValue)
        {
            try
            {
                Connect();
                _command.Connection = _connection;
                _command.CommandText = query;
                // ExecuteScalar yields the first column of the first row; for example "select
                // count(*) from t" with five rows gives 5, returned as "5".
                object val = _command.ExecuteScalar();
                // Both a missing row (null) and a SQL NULL (DBNull) return defaultValue. Any other
                // value (a number or a date as well) is returned as text.
                if (val == null || val == DBNull.Value)
                    return defaultValue;
                else
                    return val.ToString();
            }
            catch (Exception ex)
            {
                _Log.Error("Unable to ExecuteScalar: " + ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
        }
        
        /// <summary>
        /// With returnEmptyTable false, a query that finds no rows returns null instead of a table;
        /// with it true, the caller gets a table that has the result's columns but no rows.
        /// </summary>
        public DataTable ExecuteQuery(string query, bool returnEmptyTable = false)
        {
            DbDataReader reader = null;

            try
            {
                Connect();
                _command.Connection = _connection;
                _command.CommandText = query;
                reader = _command.ExecuteReader();

                // return not empty table
                if (reader.HasRows || returnEmptyTable)
                {
                    DataTable table = new DataTable();
                    // Load reads the whole reader into the table, so the reader can be closed in
                    // the finally block before the table is used.
                    table.Load(reader);

                    return table;
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                _Log.Error("Unable to ExecuteQuery: " + ex.Message, ex);
                throw new Exception(ex.Message, ex);
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }

                // Errors from Disconnect are swallowed here, so they cannot replace the returned
                // table or the exception already being thrown.
                try
                {
                    Disconnect();
                }
                catch
                {
                }
            }
        }

        public void ExecuteNonQuery(string query)
        {
            int affectedRows;

            // The row count is discarded; failures still surface as exceptions from the overload
            // below.
            ExecuteNonQuery(query, out affectedRows);
        }

        public void ExecuteNonQuery(string query, out int affectedRows)
        {
            // Stays -1 when the command fails; the failure is logged and rethrown, so callers of
            // both overloads learn of it.
            affectedRows = -1;

            try
            {
                try
                {
                    Connect();
                    _command.Connection = _connection;
                    _command.CommandText = query;
                    // The count comes from the provider; for statements that change no rows it may
                    // be -1 or 0, depending on the provider and statement.
                    affectedRows = _command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    _Log.Error("Unable to ExecuteNonQuery: " + ex.Message);
                    throw new Exception(ex.Message, ex);
                }
            }
            finally
            {
                // Disconnect errors are swallowed so they cannot hide the wrapped exception from
                // the command.
                try
                {
                    Disconnect();
                }
                catch
                {
                }
            }
        }

        public void AddParameter(string name, object value)
        {
            DbParameter parameter = _command.CreateParameter();
            parameter.ParameterName = name;
            // A null value becomes DBNull so the provider sends SQL NULL rather than leaving the
            // parameter without a value.
            parameter.Value = value ?? DBNull.Value;
            // Nothing in the execute methods removes this parameter; it remains on the shared
            // command until Parameters.Clear is called.
            _command.Parameters.Add(parameter);
        }

        // Fill Datamodel

        public List<string> GetTables()
        {
            string query;

            // SQL Server names the database in table_catalog, while MySQL puts it in table_schema,
            // so the filter column differs per provider.
            switch (_databaseType)
            {
                case DatabaseType.SqlServer:
                    query = "select distinct table_name from information_schema.tables where table_catalog = @database order by table_name";
                    break;

                case DatabaseType.MySql:
                    query = "select distinct table_name from information_schema.tables where table_schema = @database order by table_name";
                    break;

                case DatabaseType.OleDb:
                case DatabaseType.Odbc:
                    return null;

                default:
                    return null;
            }

            DataTable table;
            try
            {
                // Restricts the lookup to the database the connection string selected.
                AddParameter("@database", _connection.Database);
                table = ExecuteQuery(query);
            }
            finally
            {
                // Clears even when the query throws, so @database does not reach the next command
                // run on this instance.
                _command.Parameters.Clear();
            }

            // ExecuteQuery returns null when no rows match, so a database without tables also
            // yields null rather than an empty list.
            if (table == null)
                return null;

            List<string> tables = new List<string>();

            foreach (DataRow row in table.Rows)
                tables.Add((string)row["table_name"]);

            return tables;
        }

        public List<string> GetFields(string tableName)
        {
            string query;

            switch (_databaseType)
            {
                case DatabaseType.SqlServer:
                    // data_type is selected but only column_name is read below; results come in
                    // alphabetical order, not column order.
                    query = "select column_name, data_type from information_schema.columns where table_catalog = @database and table_name = @table order by column_name";
                    break;

                case DatabaseType.MySql:
                    query = "select column_name, data_type from information_schema.columns where table_schema = @database and table_name = @table order by column_name";
                    break;

                case DatabaseType.OleDb:
                case DatabaseType.Odbc:
                    return null;

                default:
                    return null;
            }

            DataTable table;
            try
            {
                AddParameter("@database", _connection.Database);
                // The table name is passed as a parameter, not pasted into the SQL text.
                AddParameter("@table", tableName);
                table = ExecuteQuery(query);
            }
            finally
            {
                _command.Parameters.Clear();
            }

            // An unknown table name gives no rows and therefore null, the same as an unsupported
            // provider.
            if (table == null)
                return null;

            List<string> fields = new List<string>();

            foreach (DataRow row in table.Rows)
                fields.Add((string)row["column_name"]);

            return fields;
        }

        // Interface: IDisposable

        public void Dispose()
        {
            // Closes the connection before disposing it; the command is a separate object and is
            // disposed on its own below.
            if (_connection != null)
            {
                Disconnect();
                _connection.Dispose();
            }
            
            if (_command != null)
                _command.Dispose();
        }
    }
}
