/*
 * Unit tests showing that DbArmorBase accessors refuse writes on views and on disabled operations,
 * and that debug mode reports a statement count instead of running anything. The connection string
 * names no reachable server, so each expected exception or result must come about without a
 * working connection. The accessors and entities are the test types declared here and in the
 * entity tests.
 */
using System.Collections.Generic;
using Mana.DBProxy.DBArmor;
using Mana.ShareModuleV201;
using Xunit;

namespace Mana.DBProxy.Tests
{
    /// <summary>
    /// The DBView mapping alone is expected to leave the accessor flagged as a view with insert,
    /// update and delete all disabled.
    /// </summary>
    [DBView("PersonView")]
    public class PersonView : EntityBase
    {
        [DBField, DBKey]
        public int Id { get; set; }
    }

    public class PersonDA : DbArmorBase<Person>
    {
        public PersonDA(string pConnectionString) : base(SupportDb.sqlServer, pConnectionString) { }
    }

    public class PersonViewDA : DbArmorBase<PersonView>
    {
        public PersonViewDA(string pConnectionString) : base(SupportDb.sqlServer, pConnectionString) { }
    }

    public class ArmorTests
    {
        /// <summary>
        /// Never reaches a server, so it only serves checks that fail or succeed before connecting.
        /// </summary>
        private const string Unused = "Data Source=none;User ID=sa;Password=x";

        [Fact]
        public void ViewsAndDisabledOperationsRefuseWritesBeforeTheServer()
        {
            using (PersonViewDA lView = new PersonViewDA(Unused))
            {
                Assert.True(lView.mIsDBView && lView.mDisableInsert && lView.mDisableUpdate && lView.mDisableDelete);
                Assert.Throws<DBProxyException>(() => lView.insertAndSubmit(new PersonView()));
                // Submitting an empty list still throws, so a view is refused before its items are
                // looked at.
                Assert.Throws<DBProxyException>(() => lView.submit(new List<PersonView>()));
            }
            using (PersonDA lDA = new PersonDA(Unused))
            {
                Person lPerson = new Person();
                // Each flag is set just before the call it guards, so each throw belongs to that
                // one flag.
                lDA.mDisableInsert = true;
                Assert.Throws<DBProxyException>(() => lDA.insertAndSubmit(lPerson));
                lDA.mDisableUpdate = true;
                Assert.Throws<DBProxyException>(() => lDA.updateAllAndSubmit(new List<Person> { lPerson }));
                lDA.mDisableDelete = true;
                Assert.Throws<DBProxyException>(() => lDA.deleteAndSubmit(lPerson));
                // With all three writes disabled, the parameterless submit throws DBArmorException
                // rather than DBProxyException.
                Assert.Throws<DBArmorException>(() => lDA.submit());
            }
        }

        [Fact]
        public void DebugModeSubmitsNothingAndCountsTheStatements()
        {
            using (PersonDA lDA = new PersonDA(Unused))
            {
                lDA.mDebugMode = true;
                List<Person> lList = new List<Person> { new Person { Id = 1 }, new Person { Id = 2 } };
                // Marks both entities as pending inserts without raising row-state events; mValue
                // of 2 then counts one statement per entity.
                lList.ForEach(p => p.setInsertNotEvent(true));
                SuccessFailResult<int> lResult = lDA.submit(lList);
                Assert.Equal(EMSuccessFail.success, lResult.mResult);
                Assert.Equal(2, lResult.mValue);
            }
        }
    }
}
