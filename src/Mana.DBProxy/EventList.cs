/*
 * Keeps a list of entities subscribed to their row-state, end-edit and value-changed events, and
 * raises eChanged when the list or one of its items changes. Items are subscribed as they enter
 * through the constructor, Add, addNotEvent or AddRange, and unsubscribed as they leave through
 * Remove, RemoveAt, RemoveAll, Clear or explicit Dispose; addNotEvent is the only add that skips
 * eChanged. An item whose row state becomes Deleted removes itself. The list members are hidden
 * with new, not overridden, so calls made through a List<T> reference bypass all of this
 * bookkeeping.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace Mana.DBProxy
{
    [Serializable]
    [Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)]
    public class EventList<T> : List<T>, IDisposable where T : EntityEventBase, new()
    {
        /// <summary>
        /// Makes Dispose run its cleanup only once.
        /// </summary>
        private bool _disposed;
        #region 事件及事件触发，变更的事件，需要重新读入子表中的数据
        /// <summary>
        /// The event argument holds the whole list after Add, only the added sequence after
        /// AddRange, and null after removals and item edits.
        /// </summary>
        public event EventHandler<DBListChangedEventArgs<T>> eChanged;
        #endregion

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="collection"></param>
        public EventList(IEnumerable<T> collection)
            : base(collection)
        {
            // The base constructor copies the items first; each item is then subscribed.
            this.bindListEvent();
        }
        /// <summary>
        /// 绑定各子项的事件。
        /// </summary>
        private void bindListEvent()
        {
            foreach (T t in this)
            {
                this.bindEvent(t);
            }

        }
        /// <summary>
        /// 绑定各指定项上的事件。
        /// </summary>
        /// <param name="p"></param>
        protected virtual void bindEvent(T p)
        {
            // Adding the same item twice subscribes it twice, so one edit to it raises eChanged
            // twice.
            p.eRowStateChanged += rowStateChanged;
            p.eEndEdit += pItem_eEndEdit;
            p.eValueChanged += new EventHandler<ValueChangedEventArgs>(pItem_eValueChanged);
        }
        /// <summary>
        /// 解除指定项上的事件。
        /// </summary>
        /// <param name="p"></param>
        protected virtual void breakEvent(T p)
        {
            p.eRowStateChanged -= rowStateChanged;
            p.eEndEdit -= pItem_eEndEdit;
            // A freshly created delegate still unsubscribes, because delegates compare equal by
            // target and method.
            p.eValueChanged -= new EventHandler<ValueChangedEventArgs>(pItem_eValueChanged);
        }
        /// <summary>
        /// 增加，但不产生参数中的事件。
        /// </summary>
        /// <param name="pItem"></param>
        public void addNotEvent(T pItem)
        {
            // A null item is ignored silently, without an event.
            if (null == pItem)
            {
                return;
            }
            base.Add(pItem);
            this.bindEvent(pItem);
        }
        /// <summary>
        /// 增加。
        /// </summary>
        /// <param name="pItem"></param>
        public new void Add(T pItem)
        {
            this.addNotEvent(pItem);
            // Passes the list itself as the changed set, not just the new item.
            this.raiseChangedEvent(this);
        }
        /// <summary>
        /// 从列表中批量添加对象
        /// </summary>
        /// <param name="pList"></param>
        public new void AddRange(IEnumerable<T> pList)
        {
            // pList is enumerated up to three times (Count, base.AddRange and the binding loop),
            // so a lazy sequence is evaluated again each time.
            if (null == pList || pList.Count() <= 0)
            {
                return;
            }
            base.AddRange(pList);
            IEnumerator<T> tIterator = pList.GetEnumerator();
            while (tIterator.MoveNext())
            {
                this.bindEvent(tIterator.Current);
            }
            raiseChangedEvent(pList);
        }
        /// <summary>
        /// 子项发生更改事件.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void pItem_eEndEdit(object sender, EventArgs e)
        {
            if (sender is T)
            {
                // Item edits raise eChanged with a null list, so listeners cannot tell which item
                // changed.
                this.raiseChangedEvent(null);
            }
        }
        /// <summary>
        /// 子项的更改属性
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void pItem_eValueChanged(object sender, ValueChangedEventArgs e)
        {
            if (sender is T)
            {
                this.raiseChangedEvent(null);
            }
        }
        /// <summary>
        /// 子项的状态改变
        /// </summary>
        /// <param name="pSender"></param>
        /// <param name="pE"></param>
        protected void rowStateChanged(object pSender, RowStateChangedEventArgs pE)
        {
            // Only a change to Deleted removes the item; every other row-state change is ignored.
            if (pSender is T && pE.mNewRowState == DataRowState.Deleted)
            {
                T tSendItem = pSender as T;
                if (null != tSendItem)
                {
                    this.breakEvent(tSendItem);
                }
                // This goes through the hiding Remove, so eChanged is raised with null from inside
                // the item's own event.
                Remove(tSendItem);
            }
        }
        /// <summary>
        /// 触发更新事件。
        /// </summary>
        /// <param name="pList"></param>
        private void raiseChangedEvent(IEnumerable<T> pList)
        {
            if (null != this.eChanged)
            {
                eChanged(this, new DBListChangedEventArgs<T>(pList));
            }
        }
        /// <summary>
        /// 构造函数。
        /// </summary>
        public EventList()
        {

        }
        /// <summary>
        /// 删除某个索引的定义。
        /// </summary>
        /// <param name="pIndex"></param>
        public new void RemoveAt(int pIndex)
        {
            // An out-of-range index returns silently instead of throwing, and raises no event.
            if (pIndex < 0 || pIndex >= this.Count)
            {
                return;
            }
            T tItem = this[pIndex];
            if (null != tItem)
            {
                // Unsubscribes before removing, while the item is still reachable through its
                // index.
                this.breakEvent(tItem);
            }
            base.RemoveAt(pIndex);
            this.raiseChangedEvent(null);
        }
        /// <summary>
        /// 删除指定项
        /// </summary>
        /// <param name="pItem"></param>
        public new void Remove(T pItem)
        {
            if (null != pItem)
            {
                if (null != pItem)
                {
                    this.breakEvent(pItem);
                }
                // base.Remove takes out only the first occurrence; eChanged is raised even when
                // the item was not in the list.
                base.Remove(pItem);
                this.raiseChangedEvent(null);
            }

        }
        /// <summary>
        /// 只删除指定条件的数据。
        /// </summary>
        /// <param name="pMatch">匹配度。</param>
        public new void RemoveAll(Predicate<T> pMatch)
        {
            // Matches are collected before base.RemoveAll so each one can be unsubscribed;
            // eChanged is raised even if nothing matched.
            foreach (T tItem in this.FindAll(pMatch))
            {
                this.breakEvent(tItem);
            }
            base.RemoveAll(pMatch);
            this.raiseChangedEvent(null);
        }
        /// <summary>
        /// Removes every item after unsubscribing each one; Clear forwards here.
        /// </summary>
        public void RemoveAll()
        {
            foreach (T tItem in this)
            {
                this.breakEvent(tItem);
            }
            base.Clear();
            this.raiseChangedEvent(null);
        }
        /// <summary>
        /// 清除。
        /// </summary>
        public new void Clear()
        {
            this.RemoveAll();
        }
        ~EventList()
        {
            // Finalizer path: items are not touched, only the flag is set.
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            // Cleanup already ran, so the finalizer is not needed.
            System.GC.SuppressFinalize(this);
        }
        protected virtual void Dispose(bool pDisposing)
        {
            if (_disposed)
            {
                return;
            }
            try
            {
                if (pDisposing)
                {
                    // Only explicit disposal unsubscribes and empties the list.
                    foreach (T t in this)
                    {
                        this.breakEvent(t);
                    }
                    base.Clear();
                }
            }
            finally
            {
                // Set in finally, so a throwing handler removal still marks the list as disposed.
                _disposed = true;
            }
        }
    }
    /// <summary>
    /// 列表数据改变事件参数
    /// </summary>
    public class DBListChangedEventArgs<T> : EventArgs where T : class,new()
    {
        IEnumerable<T> mChangedList;
        public DBListChangedEventArgs(IEnumerable<T> pList)
        {
            // Stores the sequence given to raiseChangedEvent, which is null for removals and item
            // edits.
            this.mChangedList = pList;
        }
    }
    /// <summary>
    /// 行状态改变时发生的事件参数
    /// </summary>
    public class RowStateChangedEventArgs : EventArgs
    {
        /// <summary>
        /// 原有状态
        /// </summary>
        public DataRowState mOldRowState;
        /// <summary>
        /// 新的状态
        /// </summary>
        public DataRowState mNewRowState;
        /// <summary>
        /// 以原来的状态，当前状态作为构造函数。
        /// </summary>
        /// <param name="pOldRowState"></param>
        /// <param name="pNewRowState"></param>
        public RowStateChangedEventArgs(DataRowState pOldRowState, DataRowState pNewRowState)
        {
            // Holds the state before and after the change; EventList acts only when mNewRowState
            // is Deleted.
            this.mOldRowState = pOldRowState;
            this.mNewRowState = pNewRowState;
        }
    }
}
