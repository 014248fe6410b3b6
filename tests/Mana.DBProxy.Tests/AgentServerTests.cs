/*
 * Integration tests that run SqlAgent, an ItemDA object, SqlManager and SQLUserManager against the
 * server that ServerFixture provides, and check the results through connection states and through
 * queries the fixture runs itself. xUnit builds one ServerFixture for this class and passes it to
 * every test, so any table or user created here stays in the fixture's database for the later
 * tests of the class.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Mana.DBProxy.DBArmor;
using Mana.DBProxy.DBManager;
using Mana.ShareModuleV201;
using Xunit;

namespace Mana.DBProxy.Tests
{
    public class AgentServerTests : IClassFixture<ServerFixture>
    {
        private readonly ServerFixture mServer;

        public AgentServerTests(ServerFixture pServer)
        {
            mServer = pServer;
        }

        [Fact]
        public void SqlAgentRunsABatchCountsAndSelectsAPage()
        {
            using (SqlAgent lAgent = new SqlAgent(mServer.mConnectionString))
            {
                lAgent.addSqlString("CREATE TABLE Page (Id int)");
                lAgent.addSqlString("INSERT INTO Page (Id) VALUES (1), (2), (3)");
                // The two queued statements run as one call, and affectedRecord is expected to be
                // 3, the rows of the INSERT, so the CREATE TABLE adds nothing to it.
                lAgent.executeSqlString(true);
                Assert.Equal(3, lAgent.affectedRecord);
                Assert.Equal(3, lAgent.getCount("Page"));
                // A page size of 2 must cut the three rows down to the first two.
                lAgent.pageSize = 2;
                Assert.Equal(2, lAgent.select("Page").Rows.Count);
                // Until openConnection is called, the agent must not leave its connection open
                // after a call; once it is opened, getCount must keep it open until
                // closeConnection.
                Assert.False(lAgent.connection.State == ConnectionState.Open);
                lAgent.openConnection();
                Assert.Equal(3, lAgent.getCount("Page"));
                Assert.Equal(ConnectionState.Open, lAgent.connection.State);
                lAgent.closeConnection();
                Assert.Equal(ConnectionState.Closed, lAgent.connection.State);
            }
        }

        [Fact]
        public void AFailingBatchIsRolledBackWhole()
        {
            using (SqlAgent lAgent = new SqlAgent(mServer.mConnectionString))
            {
                lAgent.executeNonQuery("CREATE TABLE Once (Id int PRIMARY KEY)");
                lAgent.addSqlString("INSERT INTO Once (Id) VALUES (1)");
                lAgent.addSqlString("INSERT INTO Once (Id) VALUES (1)");
                // The second INSERT breaks the primary key. The count of 0 afterwards means the
                // first INSERT, which succeeded on its own, must be undone with it.
                Assert.ThrowsAny<SqlException>(() => lAgent.executeSqlString(true));
                Assert.Equal(0, lAgent.getCount("Once"));
            }
        }

        [Fact]
        public void ArmourUsesAPassedInConnectionAndTransactionWithoutClosingThem()
        {
            using (SqlConnection lConnection = new SqlConnection(mServer.mConnectionString))
            {
                using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
                {
                    // The connection handed in is unopened, and it must still be Closed after the
                    // read.
                    lDA.createConnectionManager(SupportDb.sqlServer, lConnection);
                    lDA.mFunctions.getAllList("");
                    Assert.Equal(ConnectionState.Closed, lConnection.State);
                }
                lConnection.Open();
                using (ItemDA lDA = new ItemDA(lConnection.ConnectionString))
                using (SqlTransaction lTran = lConnection.BeginTransaction())
                {
                    // With the caller's connection open and its transaction set on mTran, the
                    // insert must leave the connection open, and row 99 must be gone once that
                    // transaction is rolled back.
                    lDA.mTran = lTran;
                    lDA.insertAndSubmit(new Item { Id = 99 });
                    Assert.Equal(ConnectionState.Open, lConnection.State);
                    lTran.Rollback();
                }
                Assert.Equal(0, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item WHERE Id = 99")));
            }
        }

        [Fact]
        public void SqlManagerCountsTheProcessesUsingADatabase()
        {
            string lMaster = ServerFixture.connectionString("master");
            // The count is taken through master for the fixture's database: 0 with nothing open,
            // then 1 while this test holds a connection. The assembly-wide CollectionBehavior
            // setting runs the tests one at a time, so no other test adds a connection meanwhile.
            Assert.Equal(0, SqlManager.getOne.getDBProcess(lMaster, mServer.mDatabase));
            using (SqlConnection lConnection = new SqlConnection(mServer.mConnectionString))
            {
                lConnection.Open();
                Assert.Equal(1, SqlManager.getOne.getDBProcess(lMaster, mServer.mDatabase));
            }
        }

        [Fact]
        public void SQLUserManagerAddsChangesThePasswordOfAndRemovesAUser()
        {
            SQLUserManager lManager = new SQLUserManager(mServer.mConnectionString);
            lManager.addSQLUser("clerk", "Pw#1");
            // In sys.database_principals, type S marks a SQL user.
            Assert.Equal("S", mServer.scalar("SELECT type FROM sys.database_principals WHERE name = 'clerk'"));
            // A wrong old password must make the change fail and leave Pw#1 in force for the next
            // call.
            Assert.ThrowsAny<SqlException>(() => lManager.modifySQLUserPassword("clerk", "wrong", "Pw#2"));
            lManager.modifySQLUserPassword("clerk", "Pw#1", "Pw#2");
            SqlConnectionStringBuilder lLogin = new SqlConnectionStringBuilder(mServer.mConnectionString) { UserID = "clerk", Password = "Pw#2" };
            using (SqlConnection lConnection = new SqlConnection(lLogin.ConnectionString))
            {
                lConnection.Open();
            }
            lManager.removeSQLUser("clerk");
            Assert.Null(mServer.scalar("SELECT name FROM sys.database_principals WHERE name = 'clerk'"));
            // After removal the principal is gone, and logging in with the last password must
            // fail.
            Assert.ThrowsAny<SqlException>(() => new SqlConnection(lLogin.ConnectionString).Open());
        }
    }
}
