/*
 * Runs a few server-level SQL Server operations. SqlManager counts the server processes using a
 * named database, and SQLUserManager creates, drops and re-passwords logins through system stored
 * procedures. Each public call opens its own connection from the given connection string and
 * closes it when done, so no connection is shared between calls. In SQLUserManager, run opens the
 * connection and passes it to an action, and callProcedure executes one procedure on that
 * connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Mana.DBProxy.DBManager
{
    /// <summary>
    /// 服务器级的查询。
    /// </summary>
    public class SqlManager
    {
        /// <summary>
        /// One shared instance, exposed through getOne. The class holds no state.
        /// </summary>
        private static readonly SqlManager _One = new SqlManager();

        public static SqlManager getOne
        {
            get { return _One; }
        }

        /// <summary>
        /// 正在使用该数据库的服务器进程数。
        /// </summary>
        public int getDBProcess(string pConnectionString, string pDatabaseName)
        {
            using (SqlConnection lConnection = new SqlConnection(pConnectionString))
            using (SqlCommand lCommand = new SqlCommand("SELECT COUNT(*) FROM [sys].[sysprocesses] WHERE [dbid] = DB_ID(@p0)", lConnection))
            {
                // The name is passed as a parameter, not spliced into the SQL. DB_ID of an unknown
                // name is NULL, which matches no row, so the count is 0.
                lCommand.Parameters.AddWithValue("@p0", pDatabaseName);
                lConnection.Open();
                return Convert.ToInt32(lCommand.ExecuteScalar());
            }
        }
    }

    /// <summary>
    /// SQL Server的登录名及其在连接所在数据库中的用户。
    /// </summary>
    public class SQLUserManager
    {
        private readonly string _ConnectionString;

        public SQLUserManager(string pConnectionString)
        {
            _ConnectionString = pConnectionString;
        }

        private void callProcedure(SqlConnection pConnection, string pName, params object[] pNameValues)
        {
            using (SqlCommand lCommand = new SqlCommand(pName, pConnection))
            {
                lCommand.CommandType = CommandType.StoredProcedure;
                for (int i = 0; i < pNameValues.Length; i += 2)
                {
                    lCommand.Parameters.AddWithValue((string)pNameValues[i], pNameValues[i + 1] ?? DBNull.Value);
                }
                lCommand.ExecuteNonQuery();
            }
        }

        private void run(Action<SqlConnection> pAction)
        {
            using (SqlConnection lConnection = new SqlConnection(_ConnectionString))
            {
                lConnection.Open();
                pAction(lConnection);
            }
        }

        public void addSQLUser(string pName, string pPassword)
        {
            run(c =>
            {
                // c.Database is the database of the opened connection. The new login gets it as
                // its default database and is then granted access to that same database.
                callProcedure(c, "sp_addlogin", "@loginame", pName, "@passwd", pPassword, "@defdb", c.Database);
                callProcedure(c, "sp_grantdbaccess", "@loginame", pName);
            });
        }

        public void removeSQLUser(string pName)
        {
            run(c =>
            {
                // Access is revoked before the login is dropped, because sp_droplogin refuses a
                // login that is still mapped to a user in a database.
                callProcedure(c, "sp_revokedbaccess", "@name_in_db", pName);
                callProcedure(c, "sp_droplogin", "@loginame", pName);
            });
        }

        public void modifySQLUserPassword(string pName, string pOldPassword, string pNewPassword)
        {
            run(c => callProcedure(c, "sp_password", "@old", pOldPassword, "@new", pNewPassword, "@loginame", pName));
        }
    }
}
