/*
 * Integration tests for the data-access classes ItemDA, NoteDA and DogDA against the fixture's
 * database. They cover reads by condition, order, page and column subset; single and list writes
 * with their transactions; identity values; parent and child tables; link handlers; and change
 * events. xUnit makes a new instance of the class for every test, so the constructor empties Item,
 * Animal, Dog and Note and seeds Items 1 to 3 (names a to c, prices 1.5 to 3.5) before each one.
 * The assembly attribute makes every test class in the assembly run one at a time.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Mana.DBProxy.Common;
using Mana.DBProxy.DBArmor;
using Mana.ShareModuleV201;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Mana.DBProxy.Tests
{
    public class ArmorServerTests : IClassFixture<ServerFixture>
    {
        private readonly ServerFixture mServer;

        public ArmorServerTests(ServerFixture pServer)
        {
            mServer = pServer;
            ServerFixture.execute(mServer.mDatabase, "DELETE FROM Item; DELETE FROM Animal; DELETE FROM Dog; DELETE FROM Note;"
                + "INSERT INTO Item (Id, Name, Price) VALUES (1, 'a', 1.5), (2, 'b', 2.5), (3, 'c', 3.5)");
        }

        /// <summary>
        /// The entities keep their order, so each assertion checks both which rows came back and in
        /// what sequence.
        /// </summary>
        private static int[] ids(IEnumerable<Item> pItems)
        {
            return pItems.Select(p => p.Id).ToArray();
        }

        [Fact]
        public void ReadsByOuterNamedAndAllConditionsInOrderWithPagingAndSubset()
        {
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                // Price >= 2.0 keeps Items 2 (b) and 3 (c). The expected result 3, 2 means that
                // true on addOrder gives descending Name order here.
                lDA.mDBAgent.addCondition2("Price", CompareType.ge, 2.0, "");
                lDA.mDBAgent.addOrder("Name", true);
                Assert.Equal(new[] { 3, 2 }, ids(lDA.mFunctions.getListByOuterCondition()));
                // The second call returns all three rows as c, b, a: the condition served one read
                // only, while the order stays for all the later reads below.
                Assert.Equal(new[] { 3, 2, 1 }, ids(lDA.mFunctions.getListByOuterCondition()));
                lDA.mCondition.Id = 1;
                lDA.mConditionFellow.Id = 2;
                // The query named range must return Ids 1 and 2, the values placed in mCondition
                // and mConditionFellow, and the kept order puts 2 (b) before 1 (a).
                Assert.Equal(new[] { 2, 1 }, ids(lDA.mFunctions.getDBListByCondition("range")));
                lDA.mCondition.Name = "c";
                Item lItem = lDA.mFunctions.getDBListByCondition("named").Single();
                Assert.Equal(3.5, lItem.Price);
                Assert.Equal(DataRowState.Unchanged, lItem.mRowState);
                // Page size 2 gives Items 3 and 2 under the kept order. Size 0 then returns all
                // three rows, which is why Last() below is a.
                lDA.mPageSize = 2;
                Assert.Equal(new[] { 3, 2 }, ids(lDA.mFunctions.getAllList("")));
                lDA.mPageSize = 0;
                Item lShort = lDA.mFunctions.getAllList("short").Last();
                Assert.Equal("a", lShort.Name);
                // The short column list leaves Price unread, so it keeps its default of 0.
                Assert.Equal(0, lShort.Price);
            }
        }

        [Fact]
        public void InsertsUpdatesAndDeletesOneEntity()
        {
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                Item lItem = new Item { Id = 10, Name = "x", Price = 1 };
                Assert.Equal(EMSuccessFail.success, lDA.insertAndSubmit(lItem).mResult);
                Assert.Equal(DataRowState.Unchanged, lItem.mRowState);
                // A second Item with Id 10 must fail with the library's primary-key-exists message
                // rather than throw.
                SuccessFailResult<int> lAgain = lDA.insertAndSubmit(new Item { Id = 10 });
                Assert.Equal(EMSuccessFail.fail, lAgain.mResult);
                Assert.Equal("主键已存在", lAgain.mInfo);

                lDA.mCondition.Id = 10;
                Item lRead = lDA.mFunctions.getDBListByCondition("Id").Single();
                // Only Price is changed, and Name must still read x after the update.
                lRead.Price = 7;
                Assert.Equal(EMSuccessFail.success, lDA.updateAndSubmit(lRead).mResult);
                Assert.Equal(7.0, mServer.scalar("SELECT Price FROM Item WHERE Id = 10"));
                Assert.Equal("x", mServer.scalar("SELECT Name FROM Item WHERE Id = 10"));

                Assert.Equal(EMSuccessFail.success, lDA.deleteAndSubmit(lRead).mResult);
                Assert.False(lDA.mFunctions.existByKey(lRead));
                Assert.Equal("数据不存在", lDA.info);
            }
        }

        [Fact]
        public void SubmitsAListInOneTransactionAndRollsBackOnFailure()
        {
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                DBList<Item> lList = lDA.mFunctions.getAllList("");
                lList.Single(p => p.Id == 1).Name = "changed";
                lList.Single(p => p.Id == 1).setUpdate(false);
                // Id 1 is edited, Id 2 is marked Deleted and Id 4 is added with autoSetChanged.
                // One submit must apply all three, leaving Items 1, 3 and 4, and leave nothing in
                // the list of rows still to submit.
                lList.Single(p => p.Id == 2).mRowState = DataRowState.Deleted;
                Item lNew = new Item { Id = 4, Name = "d" };
                lList.Add(lNew);
                lNew.autoSetChanged();
                Assert.Equal(EMSuccessFail.success, lDA.submit(lList).mResult);
                Assert.Equal("changed", mServer.scalar("SELECT Name FROM Item WHERE Id = 1"));
                Assert.Equal(3, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item")));
                Assert.Empty(lList.getSubmitList());

                // Id 5 is new but Id 3 already exists, so the failure must also undo the insert of
                // Id 5.
                List<Item> lFailing = new List<Item> { new Item { Id = 5 }, new Item { Id = 3 } };
                SuccessFailResult<int> lResult = lDA.insertAllAndSubmit(lFailing);
                Assert.Equal(EMSuccessFail.fail, lResult.mResult);
                Assert.Equal(0, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item WHERE Id = 5")));
            }
        }

        [Fact]
        public void ALongListIsOneTransactionInBatchesUnderTheParameterLimit()
        {
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                // This builds Ids 100 to 1199 and then a second Id 100, so the duplicate comes
                // only in the last rows. At three or more columns a row, 1101 rows pass SQL
                // Server's limit of 2100 parameters per command.
                List<Item> lFailing = Enumerable.Range(100, 1100).Select(i => new Item { Id = i, Name = "n" + i }).ToList();
                lFailing.Add(new Item { Id = 100 });
                SuccessFailResult<int> lResult = lDA.insertAllAndSubmit(lFailing);
                Assert.Equal(EMSuccessFail.fail, lResult.mResult);
                Assert.Contains("duplicate key", lResult.mInfo);
                // The server's duplicate key text is passed on and the agent's transaction is
                // cleared. A count of 3 means every batch before the failing one was rolled back.
                Assert.Null(lDA.mDBAgent.dbTran);
                Assert.Equal(3, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item")));
                List<Item> lLong = Enumerable.Range(100, 800).Select(i => new Item { Id = i, Name = "n" + i, Price = i }).ToList();
                // Ids 100 to 899 are 800 rows; with the 3 seeded rows that makes 803.
                Assert.Equal(EMSuccessFail.success, lDA.insertAllAndSubmit(lLong).mResult);
                Assert.Equal(803, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item")));
            }
        }

        [Fact]
        public void AnInsertGivesTheEntityItsIdentityForTheUpdate()
        {
            using (NoteDA lDA = new NoteDA(mServer.mConnectionString))
            {
                // In SQL Server, DELETE does not reseed an identity column, so the expected Id is
                // read back with MAX(Id) instead of being a fixed number.
                lDA.insertAndSubmit(new Note { Body = "first" });
                Note lNote = new Note { Body = "a" };
                SuccessFailResult<int> lResult = lDA.insertAndSubmit(lNote);
                // The insert must copy the new identity into lNote.Id and also return it as
                // mValue; the update below relies on that Id.
                Assert.Equal(Convert.ToInt32(mServer.scalar("SELECT MAX(Id) FROM Note")), lNote.Id);
                Assert.Equal(lNote.Id, lResult.mValue);
                lNote.Body = "b";
                Assert.Equal(EMSuccessFail.success, lDA.updateAndSubmit(lNote).mResult);
                Assert.Equal("b", mServer.scalar("SELECT Body FROM Note WHERE Id = " + lNote.Id));
            }
        }

        [Fact]
        public void ParentAndChildTablesAreWrittenAndReadTogether()
        {
            using (DogDA lDA = new DogDA(mServer.mConnectionString))
            {
                Dog lDog = new Dog { Id = 1, Name = "rex", Breed = "lab" };
                // A Dog spans two tables, as the queries show: Name is stored in Animal and Breed
                // in Dog, both under the same Id.
                Assert.Equal(EMSuccessFail.success, lDA.insertAndSubmit(lDog).mResult);
                Assert.Equal("rex", mServer.scalar("SELECT Name FROM Animal WHERE Id = 1"));
                lDA.insertAndSubmit(new Dog { Id = 2, Name = "ace" });
                // Dog 3 reuses the name ace, so the insert must fail with the library's
                // unique-field message.
                Assert.Equal("唯一字段的值已存在", lDA.insertAndSubmit(new Dog { Id = 3, Name = "ace" }).mInfo);
                // ace comes before rex even though rex has the lower Id.
                Assert.Equal(new[] { "ace", "rex" }, lDA.mFunctions.getAllList("").Select(p => p.Name).ToArray());
                lDA.mCondition.Name = "rex";
                Dog lRead = lDA.mFunctions.getDBListByCondition("name").Single();
                Assert.Equal("lab", lRead.Breed);
                lRead.Name = "max";
                lRead.Breed = "pug";
                // One update must write to both Animal and Dog, and one delete must remove the row
                // from both.
                Assert.Equal(EMSuccessFail.success, lDA.updateAndSubmit(lRead).mResult);
                Assert.Equal("max", mServer.scalar("SELECT Name FROM Animal WHERE Id = 1"));
                Assert.Equal("pug", mServer.scalar("SELECT Breed FROM Dog WHERE Id = 1"));
                Assert.Equal(EMSuccessFail.success, lDA.deleteAndSubmit(lRead).mResult);
                Assert.Equal(0, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Animal WHERE Id = 1")));
                Assert.Equal(0, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Dog WHERE Id = 1")));
            }
        }

        [Fact]
        public void LinkHandlersRunOnInsertUpdateAndDeleteAndMayVetoADelete()
        {
            // mCalls is static and outlives each test, so it is cleared before this test's calls
            // are recorded.
            ItemLink.mCalls.Clear();
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                Item lItem = new Item { Id = 20, Name = "keep" };
                lDA.insertAndCallLink(lItem);
                lItem.Price = 2;
                lDA.updateAndCallLink(lItem);
                // The link handler vetoes this delete and its reason comes back in mInfo. After
                // Name is set to go, the same call must succeed.
                SuccessFailResult<int> lVeto = lDA.deleteAndCallLink(lItem);
                Assert.Equal("kept by link", lVeto.mInfo);
                lItem.Name = "go";
                Assert.Equal(EMSuccessFail.success, lDA.deleteAndCallLink(lItem).mResult);
                // Only one delete entry is expected, so the vetoed attempt must leave no entry.
                Assert.Equal(new[] { "insert 20 after 1", "update 20", "delete 20" }, ItemLink.mCalls.ToArray());
                Assert.Equal(0, Convert.ToInt32(mServer.scalar("SELECT COUNT(*) FROM Item WHERE Id = 20")));
            }
        }

        [Fact]
        public void DataChangedEventsReportTheSubmittedState()
        {
            List<DADataAutoChangedEventArgs> lSeen = new List<DADataAutoChangedEventArgs>();
            EventHandler<DADataAutoChangedEventArgs> lHandler = (s, e) => lSeen.Add(e);
            // The event is static on DbArmorBase<Item>, so the handler is removed in finally to
            // keep it from seeing other tests' changes.
            DbArmorBase<Item>.eAutoDataChanged += lHandler;
            try
            {
                using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
                {
                    Item lItem = new Item { Id = 30 };
                    lDA.insertAndSubmit(lItem);
                    Assert.Same(lItem, lSeen.Single().mChangedEntity);
                    // Single() requires the insert to have raised exactly one event, carrying the
                    // same object and state Added.
                    Assert.Equal(DataRowState.Added, lSeen.Single().mChangedState);
                    lDA.deleteAllAndSubmit(new List<Item> { lItem });
                    // The delete reports Unchanged and Deleted combined as flags, not Deleted
                    // alone.
                    Assert.Equal(DataRowState.Unchanged | DataRowState.Deleted, lSeen.Last().mChangedState);
                }
            }
            finally
            {
                DbArmorBase<Item>.eAutoDataChanged -= lHandler;
            }
        }

        [Fact]
        public void TableExistAnswersFromTheServer()
        {
            using (ItemDA lDA = new ItemDA(mServer.mConnectionString))
            {
                Assert.Equal(YesNoResult.yes, lDA.tableExist());
                Assert.Equal(YesNoResult.no, lDA.tableExist("Nope"));
            }
        }
    }
}
