/*
 * Keeps a side list of items whose row state changed to Deleted, so an entity dropped from the
 * visible EventList still reaches the submit list until recycle is called. Deletions are noticed
 * through each item's eRowStateChanged event, which is subscribed in bindEvent and removed in
 * breakEvent. getSubmitList merges the changed live items with the still-deleted ones, and
 * getComprehensiveDataRowState ORs their states together. Two EventArgs classes carry a changed
 * state and, optionally, the entity for data-change events.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace Mana.DBProxy.DBArmor
{
    /// <summary>
    /// 可提交的列表：EventList在数据被标为删除时把它移出列表，DBList仍把它交给提交，直到recycle。
    /// </summary>
    [Serializable]
    public class DBList<T> : EventList<T> where T : EntityBase, new()
    {
        private readonly List<T> _DeletedList = new List<T>();

        protected override void bindEvent(T p)
        {
            // Subscribed before the base handler, so the item is recorded before EventList drops it.
            p.eRowStateChanged += deletedStateChanged;
            base.bindEvent(p);
        }

        protected override void breakEvent(T p)
        {
            base.breakEvent(p);
            p.eRowStateChanged -= deletedStateChanged;
        }

        /// <summary>
        /// Only transitions to Deleted are recorded. Contains stops an item that is deleted twice
        /// from being listed twice.
        /// </summary>
        private void deletedStateChanged(object pSender, RowStateChangedEventArgs pE)
        {
            T lItem = pSender as T;
            if (lItem != null && pE.mNewRowState == DataRowState.Deleted && !_DeletedList.Contains(lItem))
            {
                _DeletedList.Add(lItem);
            }
        }

        private static bool isChanged(T p)
        {
            return p.mRowState == DataRowState.Added || p.mRowState == DataRowState.Modified || p.mRowState == DataRowState.Deleted;
        }

        /// <summary>
        /// 需要提交的数据：列表中新增、修改的数据，及已被删除的数据。
        /// </summary>
        public List<T> getSubmitList()
        {
            // Live items come first. A deleted item is appended only while it is still Deleted and
            // not already present. Example: live A Added, live B Unchanged and deleted C give [A,
            // C].
            List<T> lResult = this.FindAll(isChanged);
            lResult.AddRange(_DeletedList.FindAll(p => p.mRowState == DataRowState.Deleted && !lResult.Contains(p)));
            return lResult;
        }

        /// <summary>
        /// 需要提交的数据的综合状态，如新增和删除得到Unchanged | Added | Deleted。
        /// </summary>
        public DataRowState getComprehensiveDataRowState()
        {
            // Unchanged is the seed, so it is set in every result; test the other flags with a
            // mask. With nothing to submit, the result is plain Unchanged.
            DataRowState lState = DataRowState.Unchanged;
            foreach (T lItem in getSubmitList())
            {
                lState = lState | lItem.mRowState;
            }
            return lState;
        }

        /// <summary>
        /// 提交后，不再保留已删除的数据。
        /// </summary>
        public void recycle()
        {
            // Without this call, deleted items stay in _DeletedList and are submitted again by the
            // next getSubmitList as long as their state is still Deleted.
            _DeletedList.Clear();
        }
    }

    public class DADataAutoChangedEventArgs : EventArgs
    {
        public DataRowState mChangedState;
        public EntityBase mChangedEntity;

        /// <summary>
        /// This overload leaves mChangedEntity null.
        /// </summary>
        public DADataAutoChangedEventArgs(DataRowState pChangedState)
        {
            mChangedState = pChangedState;
        }

        public DADataAutoChangedEventArgs(DataRowState pChangedState, EntityBase pChangedEntity)
            : this(pChangedState)
        {
            mChangedEntity = pChangedEntity;
        }
    }

    public class DADataManualChangedEventArgs : EventArgs
    {
        public DataRowState mChangedState;

        public DADataManualChangedEventArgs(DataRowState pChangedState)
        {
            mChangedState = pChangedState;
        }
    }
}
