namespace Telmevio.Configuration.SettingTypes
{
    /// <summary>
    /// The value of a <see cref="SettingsType.Sql"/> variable: a query and the database it runs on.
    /// </summary>
    public class SqlType
    {
        /// <summary>
        /// Gets or sets the connection string of the database.
        /// </summary>
        public string ConnectionString { get; set; }

        /// <summary>
        /// Gets or sets the name of the Telmevio.Database.DatabaseType value (SqlServer, MySql, OleDb, Odbc).
        /// </summary>
        public string DatabaseType { get; set; }

        /// <summary>
        /// Gets or sets the query; placeholders in it are filled before it runs.
        /// </summary>
        public string Query { get; set; }

        /// <summary>
        /// Returns the query.
        /// </summary>
        public override string ToString()
        {
            return Query;
        }
    }
}
