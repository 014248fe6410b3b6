/*
 * Tests for entity row-state tracking and the two entity lists. An entity records a DataRowState,
 * raises eRowStateChanged on most transitions, and offers "NotEvent" variants that change state
 * silently. commitChanged and rollbackChanged settle or undo a pending state, and
 * commitChanged(true) keeps a copy of the fields. EventList forwards its items' changes through
 * eChanged and drops items once they become Deleted. DBList hides deleted items from its count but
 * keeps them for submission until recycle.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Data;
using Mana.DBProxy.DBArmor;
using Xunit;

namespace Mana.DBProxy.Tests
{
    /// <summary>
    /// Serializable is needed for the BinaryFormatter round trip at the end of the first test.
    /// </summary>
    [Serializable]
    [DBTable("Person", mUseOriginalValue = true)]
    public class Person : EntityBase
    {
        [DBField, DBKey]
        public int Id { get; set; }

        [DBField("PersonName")]
        public string Name { get; set; }
    }

    public class EntityTests
    {
        [Fact]
        public void RowStateChangesRaiseTheEventAndRollBackToThePreviousState()
        {
            Person lPerson = new Person();
            List<DataRowState> lSeen = new List<DataRowState>();
            // Records every state the event reports, so the final sequence shows which calls
            // raised it.
            lPerson.eRowStateChanged += (s, e) => lSeen.Add(e.mNewRowState);
            lPerson.autoSetChanged();
            Assert.Equal(DataRowState.Added, lPerson.mRowState);
            lPerson.commitChanged(false);
            Assert.Equal(DataRowState.Unchanged, lPerson.mRowState);
            // On an Unchanged entity setInsert changes nothing and adds no event, so the list
            // holds four entries, not five.
            lPerson.setInsert(false);
            Assert.Equal(DataRowState.Unchanged, lPerson.mRowState);
            lPerson.setUpdate(false);
            Assert.Equal(DataRowState.Modified, lPerson.mRowState);
            // Rollback returns to the state before setUpdate: Modified goes back to Unchanged.
            lPerson.rollbackChanged();
            Assert.Equal(DataRowState.Unchanged, lPerson.mRowState);
            Assert.Equal(new[] { DataRowState.Added, DataRowState.Unchanged, DataRowState.Modified, DataRowState.Unchanged }, lSeen.ToArray());
            // Silent delete: no fifth event, yet the following commit turns the deleted row into
            // Detached.
            lPerson.setDeleteNotEvent();
            Assert.Equal(4, lSeen.Count);
            lPerson.commitChanged(false);
            Assert.Equal(DataRowState.Detached, lPerson.mRowState);
            using (MemoryStream lStream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(lStream, lPerson);
                lStream.Position = 0;
                // Detached survives serialization, so row state is part of the serialized fields.
                Assert.Equal(DataRowState.Detached, ((Person)new BinaryFormatter().Deserialize(lStream)).mRowState);
            }
        }

        [Fact]
        public void CommitWithOriginalValueKeepsACopyOfTheFields()
        {
            Person lPerson = new Person { Id = 3, Name = "a" };
            lPerson.setInsertNotEvent(true);
            // Committing with true stores a field copy in _OriginalData; changing Name afterwards
            // leaves the copy's "a" and its Unchanged state intact.
            lPerson.commitChanged(true);
            lPerson.Name = "b";
            Person lOriginal = (Person)lPerson._OriginalData;
            Assert.Equal("a", lOriginal.Name);
            Assert.Equal(3, lOriginal.Id);
            Assert.Equal(DataRowState.Unchanged, lOriginal.mRowState);
        }

        [Fact]
        public void EventListDropsDeletedItemsAndRaisesChanged()
        {
            EventList<Person> lList = new EventList<Person>();
            int lChanged = 0;
            lList.eChanged += (s, e) => lChanged++;
            Person lPerson = new Person();
            lList.Add(lPerson);
            lList.addNotEvent(new Person());
            // Only Add raised eChanged; addNotEvent stayed silent.
            Assert.Equal(1, lChanged);
            lPerson.raiseValueChangedEvent("Name");
            Assert.Equal(2, lChanged);
            // Marking the item Deleted removes it from the list and raises eChanged once more.
            lPerson.mRowState = DataRowState.Deleted;
            Assert.Single(lList);
            Assert.Equal(3, lChanged);
            // A removed item's changes are no longer forwarded, so the count stays at 3.
            lPerson.raiseValueChangedEvent("Name");
            Assert.Equal(3, lChanged);
        }

        [Fact]
        public void DBListKeepsDeletedItemsForSubmitUntilRecycled()
        {
            DBList<Person> lList = new DBList<Person>();
            Person lAdded = new Person(), lDeleted = new Person(), lSame = new Person();
            // Set before adding so these two stand for existing rows; only lDeleted is changed
            // later.
            lDeleted.mRowState = DataRowState.Unchanged;
            lSame.mRowState = DataRowState.Unchanged;
            lList.Add(lAdded);
            lList.Add(lDeleted);
            lList.Add(lSame);
            lAdded.autoSetChanged();
            lDeleted.mRowState = DataRowState.Deleted;
            // The deleted item no longer counts, yet getSubmitList still returns it, while the
            // untouched lSame is left out.
            Assert.Equal(2, lList.Count);
            Assert.Equal(new[] { lAdded, lDeleted }, lList.getSubmitList());
            // The combined state ORs the flags of all held items, including lSame's Unchanged.
            Assert.Equal(DataRowState.Unchanged | DataRowState.Added | DataRowState.Deleted, lList.getComprehensiveDataRowState());
            // recycle discards the deleted items, leaving only the pending insert to submit.
            lList.recycle();
            Assert.Equal(new[] { lAdded }, lList.getSubmitList());
        }
    }
}
