/*
 * Gives the server tests a throwaway SQL Server database: the constructor creates a uniquely named
 * database with the four tables the entities map onto, and Dispose drops it. Connections are
 * opened fresh per call from environment settings, so execute and scalar hold nothing open between
 * statements. Creating and dropping go through master, because the test database does not exist
 * yet or must not be in use at those points.
 */
using System;
using System.Data.SqlClient;
using Xunit;

namespace Mana.DBProxy.Tests
{
    /// <summary>
    /// A database of its own on the SQL Server that BACKEND_SQL_SERVER and BACKEND_SQL_PASSWORD
    /// name (tests/run-all.sh starts the stand-in and sets both).
    /// </summary>
    public class ServerFixture : IDisposable
    {
        /// <summary>
        /// Eight hex characters of a new GUID, e.g. "mana1a2b3c4d", keep concurrent runs on one
        /// server apart.
        /// </summary>
        public readonly string mDatabase = "mana" + Guid.NewGuid().ToString("N").Substring(0, 8);

        public static string connectionString(string pDatabase)
        {
            string lServer = Environment.GetEnvironmentVariable("BACKEND_SQL_SERVER");
            // Fails the test with a clear message instead of an obscure connection error when the
            // server variable is missing.
            Assert.False(string.IsNullOrEmpty(lServer), "BACKEND_SQL_SERVER is not set");
            return new SqlConnectionStringBuilder
            {
                DataSource = lServer,
                UserID = "sa",
                Password = Environment.GetEnvironmentVariable("BACKEND_SQL_PASSWORD"),
                InitialCatalog = pDatabase,
                Pooling = false,
                Encrypt = false
            }.ConnectionString;
        }

        /// <summary>
        /// Rebuilt on each read from the environment and mDatabase.
        /// </summary>
        public string mConnectionString
        {
            get { return connectionString(mDatabase); }
        }

        public ServerFixture()
        {
            // CREATE DATABASE runs from master since the new database cannot be the connection's
            // catalog yet.
            execute("master", "CREATE DATABASE [" + mDatabase + "]");
            execute(mDatabase, "CREATE TABLE Item (Id int PRIMARY KEY, Name nvarchar(50), Price float);"
                + "CREATE TABLE Animal (Id int PRIMARY KEY, Name nvarchar(50));"
                + "CREATE TABLE Dog (Id int PRIMARY KEY, Breed nvarchar(50));"
                + "CREATE TABLE Note (Id int IDENTITY(1,1) PRIMARY KEY, Body nvarchar(50))");
        }

        /// <summary>
        /// Static and self-contained: one connection, one statement, closed again on return.
        /// </summary>
        public static void execute(string pDatabase, string pSql)
        {
            using (SqlConnection lConnection = new SqlConnection(connectionString(pDatabase)))
            using (SqlCommand lCommand = new SqlCommand(pSql, lConnection))
            {
                lConnection.Open();
                lCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns the first column of the first row from the fixture's own database.
        /// </summary>
        public object scalar(string pSql)
        {
            using (SqlConnection lConnection = new SqlConnection(mConnectionString))
            using (SqlCommand lCommand = new SqlCommand(pSql, lConnection))
            {
                lConnection.Open();
                return lCommand.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            // Runs from master so no connection sits inside the database being dropped.
            execute("master", "DROP DATABASE [" + mDatabase + "]");
        }
    }
}
