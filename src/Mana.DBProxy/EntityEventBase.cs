using System;
using System.Data;

namespace Mana.DBProxy
{
    /// <summary>
    /// With MemberSerialization.OptIn, only members marked for JSON are written, and DataContract
    /// likewise needs DataMember. The events here carry neither mark.
    /// </summary>
    [Serializable]
    [Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)]
    [System.Runtime.Serialization.DataContract] 
    public class EntityEventBase
    {
        #region 事件
        /// <summary>
        /// 发况开始编辑时发生的事件
        /// </summary>
        [field: NonSerialized]
        public event EventHandler eBeginEdit;
        /// <summary>
        /// 发生完成编辑时发生的事件
        /// </summary>
        [field: NonSerialized]
        public event EventHandler eEndEdit;
        /// <summary>
        /// 更改了值时发生的事件
        /// </summary>
        [field: NonSerialized]
        public event EventHandler<ValueChangedEventArgs> eValueChanged;
        /// <summary>
        /// 更改了数据行的状态时发生的事件
        /// </summary>
        [field: NonSerialized]
        public event EventHandler<RowStateChangedEventArgs> eRowStateChanged;
        /// <summary>
        /// 发生数据行的状态更改事件。
        /// </summary>
        /// <param name="pOldRowState"></param>
        /// <param name="pNewRowState"></param>
        protected void raiseRowStateChangedEvent(DataRowState pOldRowState, DataRowState pNewRowState)
        {
            // Handlers receive this object as sender.
            if (null != eRowStateChanged)
            {
                eRowStateChanged(this, new RowStateChangedEventArgs(pOldRowState, pNewRowState));
            }
        }
        /// <summary>
        /// 发生开始编辑事件。
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void raiseBeginEditEvent(object sender, EventArgs e)
        {
            // The sender argument is not passed on, so handlers always see this object as sender.
            if (null != eBeginEdit)
            {
                eBeginEdit(this, e);
            }
        }
        /// <summary>
        /// 发生结束编辑事件。
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void raiseEndEditEvent(object sender, EventArgs e)
        {
            if (null != eEndEdit)
            {
                eEndEdit(this, e);
            }
        }
        /// <summary>
        /// 发生值更改事件。
        /// </summary>
        public void raiseValueChangedEvent()
        {
            if (null != eValueChanged)
            {
                // Passes one shared static instance to every handler, so a handler that writes its
                // fields changes them for all later raises.
                eValueChanged(this, ValueChangedEventArgs.emtpy);
            }
        }
        /// <summary>
        /// 发生值更改事件。
        /// </summary>
        /// <param name="valueName"></param>
        public void raiseValueChangedEvent(string valueName)
        {
            if (null != eValueChanged)
            {
                // Only the name is set; the old and new values stay null.
                eValueChanged(this, new ValueChangedEventArgs(valueName));
            }
        }
        /// <summary>
        /// 发生值更改事件。
        /// </summary>
        /// <param name="args"></param>
        public void raiseValueChangedEvent(ValueChangedEventArgs args)
        {
            if (null != eValueChanged)
            {
                eValueChanged(this, args);
            }
        }

        #endregion

    }
    /// <summary>
    /// The fields are public and mutable. The constructors chain, so each longer form sets one more
    /// field.
    /// </summary>
    public class ValueChangedEventArgs : EventArgs
    {
        /// <summary>
        /// 值的旧值。
        /// </summary>
        public object mValueOld;
        /// <summary>
        /// 值的新值。
        /// </summary>
        public object mValueNew;
        /// <summary>
        /// 更改值的名称。
        /// </summary>
        public string mValueName;
        /// <summary>
        /// 默认构造函数。
        /// </summary>
        public ValueChangedEventArgs()
        { }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="valueName"></param>
        public ValueChangedEventArgs(string valueName)
        {
            mValueName = valueName;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="valueName"></param>
        /// <param name="newValue"></param>
        public ValueChangedEventArgs(string valueName, object newValue)
            : this(valueName)
        {
            mValueNew = newValue;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="valueName"></param>
        /// <param name="newValue"></param>
        /// <param name="oldValue"></param>
        public ValueChangedEventArgs(string valueName, object newValue, object oldValue)
            : this(valueName, newValue)
        {
            mValueOld = oldValue;
        }
        /// <summary>
        /// 空的。
        /// </summary>
        public static ValueChangedEventArgs emtpy = new ValueChangedEventArgs();
    }
}
