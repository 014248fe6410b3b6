/*
 * Tracks an entity's DataRowState and remembers the state just before the latest change, so one
 * step can be undone. Changes made through mRowState raise the base class's row-state event, while
 * the NotEvent setters change the state silently. commitChanged moves the entity to its
 * after-submit state and can copy the DBField properties into a new instance kept in
 * _OriginalData. A new entity starts Detached.
 */
using System;
using System.Data;
using System.Reflection;
using Mana.DBProxy.DBArmor;

namespace Mana.DBProxy
{
    /// <summary>
    /// 所有实体的基类：记录行状态（设置mRowState时发生行状态事件）及上一次的状态以便回滚。
    /// </summary>
    [Serializable]
    public class EntityBase : EntityEventBase, IDisposable
    {
        private DataRowState _RowState = DataRowState.Detached;
        private DataRowState _PreviousRowState = DataRowState.Detached;

        /// <summary>
        /// 读取时的原始数据，mUseOriginalValue时用于只更新改变的字段。
        /// </summary>
        public EntityBase _OriginalData;

        public int mRowIndex;

        public DataRowState mRowState
        {
            get { return _RowState; }
            set
            {
                // Setting the same state does nothing: no event is raised and _PreviousRowState is
                // kept.
                if (_RowState == value)
                {
                    return;
                }
                // The old state is captured first because setStateNotEvent overwrites it; the
                // event then receives both the old and the new state.
                DataRowState lOld = _RowState;
                setStateNotEvent(value);
                raiseRowStateChangedEvent(lOld, value);
            }
        }

        private void setStateNotEvent(DataRowState pState)
        {
            // Both evented and silent changes pass through here and record the state being left.
            _PreviousRowState = _RowState;
            _RowState = pState;
        }

        /// <summary>
        /// 新的数据变为Added，未改变的数据变为Modified，其余不变。
        /// </summary>
        public void autoSetChanged()
        {
            // Added, Modified and Deleted are left as they are, so marking an already deleted
            // entity as changed does not revive it.
            if (_RowState == DataRowState.Detached)
            {
                mRowState = DataRowState.Added;
            }
            else if (_RowState == DataRowState.Unchanged)
            {
                mRowState = DataRowState.Modified;
            }
        }

        /// <summary>
        /// 设为插入；pForce为假时只有新的数据才改变。
        /// </summary>
        public void setInsert(bool pForce)
        {
            if (pForce || _RowState == DataRowState.Detached)
            {
                mRowState = DataRowState.Added;
            }
        }

        /// <summary>
        /// 设为修改；pForce为假时只有未改变的数据才改变。
        /// </summary>
        public void setUpdate(bool pForce)
        {
            if (pForce || _RowState == DataRowState.Unchanged)
            {
                mRowState = DataRowState.Modified;
            }
        }

        /// <summary>
        /// Same rules as setInsert and setUpdate, but no event is raised, so row-state listeners
        /// are not told.
        /// </summary>
        public void setInsertNotEvent(bool pForce)
        {
            if (pForce || _RowState == DataRowState.Detached)
            {
                setStateNotEvent(DataRowState.Added);
            }
        }

        public void setUpdateNotEvent(bool pForce)
        {
            if (pForce || _RowState == DataRowState.Unchanged)
            {
                setStateNotEvent(DataRowState.Modified);
            }
        }

        public void setDeleteNotEvent()
        {
            // Unlike the other setters, this applies from any state, Detached included.
            setStateNotEvent(DataRowState.Deleted);
        }

        /// <summary>
        /// 提交后：删除的数据变为Detached，其余变为Unchanged；pUseOriginalValue时当前值成为原始值。
        /// </summary>
        public void commitChanged(bool pUseOriginalValue)
        {
            // Example: Deleted becomes Detached and Added becomes Unchanged, raising the event.
            // _PreviousRowState is then set to the new state, so rollbackChanged right after a
            // commit changes nothing.
            mRowState = _RowState == DataRowState.Deleted ? DataRowState.Detached : DataRowState.Unchanged;
            _PreviousRowState = _RowState;
            if (pUseOriginalValue)
            {
                // The copy is a new instance of the runtime type, so that type needs a public
                // parameterless constructor. Only readable and writable DBField properties are
                // copied, and by assignment, so reference-type values are shared with the entity
                // rather than cloned.
                EntityBase lOriginal = (EntityBase)Activator.CreateInstance(GetType());
                foreach (PropertyInfo lProp in GetType().GetProperties())
                {
                    if (lProp.CanRead && lProp.CanWrite && lProp.IsDefined(typeof(DBFieldAttribute), true))
                    {
                        lProp.SetValue(lOriginal, lProp.GetValue(this, null), null);
                    }
                }
                lOriginal.mRowIndex = mRowIndex;
                // The copy is marked Unchanged silently, so creating it raises no event.
                lOriginal.setStateNotEvent(DataRowState.Unchanged);
                _OriginalData = lOriginal;
            }
        }

        /// <summary>
        /// 回到最后一次改变之前的行状态。
        /// </summary>
        public void rollbackChanged()
        {
            // Only one step is kept, and setStateNotEvent records the state it leaves, so a second
            // call swaps back. Example: Unchanged, then setUpdate gives Modified, rollback gives
            // Unchanged, and rollback again gives Modified.
            mRowState = _PreviousRowState;
        }

        public void Dispose()
        {
            // Only the copy is released; nothing else on the entity is disposed.
            if (_OriginalData != null)
            {
                _OriginalData.Dispose();
                _OriginalData = null;
            }
        }
    }
}
