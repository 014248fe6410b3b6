/*
 * Entities and accessors for the server-backed tests, mapped onto the tables that ServerFixture
 * creates. Item combines read and update subsets, an order and named conditions; Dog extends
 * Animal with mJoinParent, so its Name lives in the Animal table while Dog holds only Id and
 * Breed. Note's key is auto-identity, matching the IDENTITY column. ItemLink is attached to ItemDA
 * and logs every callback into one static list, so tests that inspect it share and must reset that
 * list.
 */
using System.Collections.Generic;
using System.Data;
using Mana.DBProxy.Common;
using Mana.DBProxy.DBArmor;
using Mana.ShareModuleV201;

namespace Mana.DBProxy.Tests
{
    [DBTable("Item", mUseOriginalValue = true)]
    public class Item : EntityBase
    {
        /// <summary>
        /// Id is the key, is in the "short" read subset, and is the field behind the "range"
        /// condition, compared with Between.
        /// </summary>
        [DBField, DBKey, DBOrder(false, 1), DBReadSubset("short"), DBCondition("range", CompareType.Between)]
        public int Id { get; set; }

        [DBField, DBReadSubset("short"), DBCondition("named")]
        public string Name { get; set; }

        [DBField, DBUpdateSubset("price")]
        public double Price { get; set; }
    }

    public class ItemDA : DbArmorBase<Item>
    {
        public ItemDA(string pConnectionString) : base(SupportDb.sqlServer, pConnectionString) { }
    }

    [DBTable("Animal")]
    public class Animal : EntityBase
    {
        [DBField, DBKey]
        public int Id { get; set; }

        /// <summary>
        /// Name carries Animal's ordering, the "name" condition and a uniqueness mark, and Dog
        /// inherits all of them.
        /// </summary>
        [DBField, DBOrder(true, 1), DBCondition("name"), DBUnique]
        public string Name { get; set; }
    }

    [DBTable("Dog", mJoinParent = true)]
    public class Dog : Animal
    {
        [DBField]
        public string Breed { get; set; }
    }

    public class DogDA : DbArmorBase<Dog>
    {
        public DogDA(string pConnectionString) : base(SupportDb.sqlServer, pConnectionString) { }
    }

    [DBTable("Note")]
    public class Note : EntityBase
    {
        /// <summary>
        /// mAutoIdentity lets the server assign Id through its IDENTITY column.
        /// </summary>
        [DBField(mAutoIdentity = true), DBKey]
        public int Id { get; set; }

        [DBField]
        public string Body { get; set; }
    }

    public class NoteDA : DbArmorBase<Note>
    {
        public NoteDA(string pConnectionString) : base(SupportDb.sqlServer, pConnectionString) { }
    }

    /// <summary>
    /// Linked to ItemDA: records each call, an insert with the count of its item's rows in the
    /// transaction; a delete check vetoes an item named "keep".
    /// </summary>
    [DBLink(typeof(ItemDA))]
    public class ItemLink : IDBLink
    {
        /// <summary>
        /// Static, so calls from every ItemDA instance and every test accumulate here until
        /// cleared.
        /// </summary>
        public static readonly List<string> mCalls = new List<string>();

        public void linkInsert(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
            // The count runs on the caller's transaction, so it sees the row written in that
            // transaction before commit and shows whether the callback ran after the insert.
            using (IDbCommand lCommand = pTrans.Connection.CreateCommand())
            {
                lCommand.Transaction = pTrans;
                lCommand.CommandText = "SELECT COUNT(*) FROM Item WHERE Id = " + ((Item)pLinkData).Id;
                mCalls.Add("insert " + ((Item)pLinkData).Id + " after " + lCommand.ExecuteScalar());
            }
        }
        public void linkUpdate(object pLinkSender, object pLinkData, IDbTransaction pTrans) { mCalls.Add("update " + ((Item)pLinkData).Id); }
        public void linkDelete(object pLinkSender, object pLinkData, IDbTransaction pTrans) { mCalls.Add("delete " + ((Item)pLinkData).Id); }
        public void linkSelect(object pLinkSender, object pLinkData, IDbTransaction pTrans) { }
        public string linkDeleteCheck(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
            // A non-empty message vetoes the delete; an empty string lets it go ahead.
            return ((Item)pLinkData).Name == "keep" ? "kept by link" : "";
        }
        public void Dispose() { }
    }
}
