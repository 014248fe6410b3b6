using System.Collections.Generic;
using Mana.DBProxy.DBArmor;
using Mana.ShareModuleV201;
using Xunit;

namespace Mana.DBProxy.Tests
{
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
        private const string Unused = "Data Source=none;User ID=sa;Password=x";

        [Fact]
        public void ArmorPassesTheStrongNameGateAndReadsItsMapping()
        {
            Assert.True(MyStrongNamePermission.strongNamePermission());
            using (PersonDA lDA = new PersonDA(Unused))
            {
                Assert.Equal("Person", lDA.mTableName);
                Assert.Equal("Person", lDA.mDBAgent.objectName);
                Assert.True(lDA.mUseOriginalValue);
                Assert.False(lDA.mIsDBView);
                Assert.Equal(Unused, lDA.mConnectionString);
            }
        }

        [Fact]
        public void ViewsAndDisabledOperationsRefuseWritesBeforeTheServer()
        {
            using (PersonViewDA lView = new PersonViewDA(Unused))
            {
                Assert.True(lView.mIsDBView && lView.mDisableInsert && lView.mDisableUpdate && lView.mDisableDelete);
                Assert.Throws<DBProxyException>(() => lView.insertAndSubmit(new PersonView()));
                Assert.Throws<DBProxyException>(() => lView.submit(new List<PersonView>()));
            }
            using (PersonDA lDA = new PersonDA(Unused))
            {
                Person lPerson = new Person();
                lDA.mDisableInsert = true;
                Assert.Throws<DBProxyException>(() => lDA.insertAndSubmit(lPerson));
                lDA.mDisableUpdate = true;
                Assert.Throws<DBProxyException>(() => lDA.updateAllAndSubmit(new List<Person> { lPerson }));
                lDA.mDisableDelete = true;
                Assert.Throws<DBProxyException>(() => lDA.deleteAndSubmit(lPerson));
                Assert.Throws<DBArmorException>(() => lDA.submit());
            }
        }

        [Fact]
        public void DebugModeSubmitsNothingAndCountsTheStatements()
        {
            using (PersonDA lDA = new PersonDA(Unused))
            {
                lDA.mDebugMode = true;
                Person lPerson = new Person { Id = 1 };
                lPerson.setInsertNotEvent(true);
                Assert.Equal(EMSuccessFail.success, lDA.submit(lPerson).mResult);
                lDA.mDebugMode = false;
                lDA.mDisableInsert = true;
                Assert.Equal(0, lDA.submit(new List<Person> { lPerson }).mValue);
            }
        }
    }
}
