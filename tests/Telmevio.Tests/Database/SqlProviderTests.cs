/*
 * Integration tests run SqlProvider against a live MariaDB database over both the MySql and Odbc
 * database types. NewTable drops and recreates the named table with two rows before each test, so
 * reruns start from the same data. The tests cover ExecuteScalar fallbacks, ExecuteQuery returning
 * null or an empty table, affected-row counts, exceptions from bad SQL, and schema lookups. Each
 * provider is disposed at the end of its using block.
 */
using System.Data;
using Telmevio.Database;
using Xunit;

namespace Telmevio.Tests.Database
{
    /// <summary>
    /// Runs against the MariaDB test database that tests/run.sh creates (docurouter_test, user docurouter).
    /// </summary>
    public class SqlProviderTests
    {
        /// <summary>
        /// SslMode=None turns off TLS for the local server connection.
        /// </summary>
        public const string MySqlConnection = "Server=127.0.0.1;Database=docurouter_test;Uid=docurouter;Pwd=docurouter;SslMode=None";
        private const string OdbcConnection = "Driver={MariaDB Unicode};Server=127.0.0.1;Database=docurouter_test;User=docurouter;Password=docurouter";

        /// <summary>
        /// The note column is left null on both rows so that ExecuteScalar's null fallback can be
        /// tested, and the affected count of the two-row insert is checked here so that a setup
        /// failure shows up before any test assertion.
        /// </summary>
        private static SqlProvider NewTable(DatabaseType type, string connection, string table)
        {
            var provider = new SqlProvider(type, connection);
            provider.ExecuteNonQuery("drop table if exists " + table);
            provider.ExecuteNonQuery("create table " + table + " (id int primary key, name varchar(50), note varchar(50))");
            int affected;
            provider.ExecuteNonQuery("insert into " + table + " (id, name) values (1, 'Alice'), (2, 'Bob')", out affected);
            Assert.Equal(2, affected);
            return provider;
        }

        [Fact]
        public void MySql_ScalarQueryAndNonQuery()
        {
            using (var provider = NewTable(DatabaseType.MySql, MySqlConnection, "customers"))
            {
                // ExecuteScalar returns the value as a string and falls back to its second
                // argument both when no row matches (id 3) and when the column is null (note of id
                // 1); count(*) comes back as the string "2".
                Assert.Equal("Bob", provider.ExecuteScalar("select name from customers where id = 2", "none"));
                Assert.Equal("none", provider.ExecuteScalar("select name from customers where id = 3", "none"));
                Assert.Equal("none", provider.ExecuteScalar("select note from customers where id = 1", "none"));
                Assert.Equal("2", provider.ExecuteScalar("select count(*) from customers", "none"));

                var table = provider.ExecuteQuery("select id, name from customers order by id");
                Assert.Equal(2, table.Rows.Count);
                Assert.Equal("Alice", table.Rows[0]["name"]);
                // Without the second argument an empty result gives null; passing true gives an
                // empty DataTable instead.
                Assert.Null(provider.ExecuteQuery("select * from customers where id = 9"));
                Assert.Equal(0, provider.ExecuteQuery("select * from customers where id = 9", true).Rows.Count);

                int affected;
                // Both rows change from null to 'x', so the count is 2 whether the driver reports
                // matched rows or changed rows.
                provider.ExecuteNonQuery("update customers set note = 'x'", out affected);
                Assert.Equal(2, affected);
                // Both ExecuteNonQuery overloads throw with ThrowExceptions left at its default,
                // whereas Connect below reports failure as false until ThrowExceptions is set.
                Assert.ThrowsAny<System.Exception>(() => provider.ExecuteNonQuery("update missing_table set note = 'x'"));
                Assert.ThrowsAny<System.Exception>(() => provider.ExecuteNonQuery("update missing_table set note = 'x'", out affected));
            }
        }

        [Fact]
        public void MySql_TablesAndFields()
        {
            using (var provider = NewTable(DatabaseType.MySql, MySqlConnection, "orders"))
            {
                Assert.Contains("orders", provider.GetTables());
                // Fields come back in the column order of the create statement.
                Assert.Equal(new[] { "id", "name", "note" }, provider.GetFields("orders"));
                // An unknown table gives null, not an empty list.
                Assert.Null(provider.GetFields("no_such_table"));
            }
        }

        [Fact]
        public void Connect_ReportsOrThrowsOnBadCredentials()
        {
            // The credentials differ from the working ones only by the password.
            using (var provider = new SqlProvider(DatabaseType.MySql, "Server=127.0.0.1;Database=docurouter_test;Uid=docurouter;Pwd=wrong;SslMode=None"))
            {
                Assert.False(provider.Connect());
                provider.ThrowExceptions = true;
                Assert.ThrowsAny<System.Exception>(() => provider.Connect());
            }
        }

        [Fact]
        public void Odbc_ScalarQueryAndNonQuery()
        {
            using (var provider = NewTable(DatabaseType.Odbc, OdbcConnection, "odbc_customers"))
            {
                Assert.Equal("Alice", provider.ExecuteScalar("select name from odbc_customers where id = 1", "none"));
                Assert.Equal("none", provider.ExecuteScalar("select name from odbc_customers where id = 5", "none"));
                Assert.Equal(2, provider.ExecuteQuery("select * from odbc_customers").Rows.Count);
                // Over Odbc, GetTables and GetFields give null even though queries on the same
                // table work.
                Assert.Null(provider.GetTables());
                Assert.Null(provider.GetFields("odbc_customers"));
            }
        }
    }
}
