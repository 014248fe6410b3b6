/*
 * Maps an entity type T to one database table or view through attributes, builds SQL through a
 * per-database agent (mDBAgent), and writes entity changes according to each entity's row state.
 * The constructors read the class attributes to set the table name, the insert/update/delete
 * switches and an optional join to the table of T's base class. Single-entity submits go through
 * the mFunctions helper. List submits add one statement per entity to the agent, run them in a
 * single execute call, then drop deleted entities and commit the row states of the rest. Link
 * handler classes are found by reflection and created anew for each insert, update, delete or
 * select so they can work inside the same transaction. Static events report changes, and reader
 * rows are turned back into entities with typed conversions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Mana.ShareModuleV201;
using System.Data;
using System.Reflection;
using System.Data.SqlClient;
using System.Data.OleDb;
using Mana.DBProxy.Common;
using System.Security;
using System.Data.Common;

namespace Mana.DBProxy.DBArmor
{
    /// <summary>
    /// T must derive from EntityBase and have a parameterless constructor, because getEmptyData
    /// builds rows with new T(). The class also implements IDBLink with empty virtual handlers, so
    /// a subclass can act as a link handler for another armor by overriding them.
    /// </summary>
    public class DbArmorBase<T> : IDisposable, IDBLink where T : EntityBase, new()
    {
        private string _publicKey = "0024000004800000940000000602000000240000525341310004000001000100ddf92244c726a498374b033ab3eecd236708a4a7c8840a266f4b7442c703aa9802431feb24911f883fb374cdfefee9d831130558b07a9b7e12ffdb6cd2856b87e73330838979cb1eb2b0f83fb10f25d711f331dbedf92a9a5c614480fe918cfd39a7926a62555def8cb3bda39f2639d99a86bef8f4836a877449bff2626192af";

        /// <summary>
        /// submitInternal(T) returns this text as the failure message when an mFunctions insert,
        /// delete or update call returns false.
        /// </summary>
        public string info = "";
        /// <summary>
        /// Selects the function, statistics and agent implementations. It is also passed again when
        /// a transaction is attached through the mTran setter.
        /// </summary>
        protected SupportDb mDBType = SupportDb.sqlServer;

        public DBArmorFunction<T> mFunctions;
        public DBAgent mDBAgent;
        public DBArmorStatistics<T> mStatistics;
        public DBOutput<T> mOutput;
        /// <summary>
        /// When set, the write methods return a success result without touching the database. The
        /// list submit instead sets affectedRecord to its statement count.
        /// </summary>
        public bool mDebugMode;
        /// <summary>
        /// parseClassAttribute sets the three disable switches: all true for a view, all false for
        /// a table. The single-entity write methods throw when the matching switch is set, while
        /// the list submit silently skips entities of a disabled kind.
        /// </summary>
        public bool mDisableUpdate;
        public bool mDisableInsert;
        public bool mDisableDelete;
        /// <summary>
        /// When true, loadFromReader keeps a second copy of each row in _OriginalData, and the
        /// update parameter builders leave out fields whose value still equals that copy.
        /// </summary>
        public bool mUseOriginalValue;
        /// <summary>
        /// When true, every write method throws a DBProxyException before doing anything else.
        /// </summary>
        public bool mIsDBView;

        #region Link动态链接库

        /// <summary>
        /// 链关的表的对像
        /// </summary>
        private List<Type> _LinkObject;

        /// <summary>
        /// 查找Link类
        /// </summary>
        protected void searchLink(bool pForceRefresh = false)
        {
            // The discovered handler list is cached; only a forced refresh rebuilds it. The
            // protected callLink* helpers never call this themselves, so they see nothing until a
            // public wrapper or the searching constructor has filled the cache.
            if (_LinkObject != null && !pForceRefresh)
            {
                return;
            }
            _LinkObject = new List<Type>();
            List<Assembly> lAssemblys = new List<Assembly>();
            // GetEntryAssembly can return null, for example when hosted from unmanaged code.
            // searchAssembly skips a null entry.
            Assembly ass = Assembly.GetEntryAssembly();
            if (!lAssemblys.Contains(ass))
            {
                lAssemblys.Add(ass);
            }
          
            // The assembly holding the concrete armor subclass is scanned, so handlers declared
            // next to the subclass are found.
            ass = Assembly.GetAssembly(this.GetType());
            if (!lAssemblys.Contains(ass))
            {
                lAssemblys.Add(ass);
            }
            if (this.GetType().BaseType != null)
            {
                ass=Assembly.GetAssembly(this.GetType().BaseType);
                // The base type's assembly is added only when it is not this library itself, which
                // keeps the proxy library out of the scan unless it is the entry assembly.
                if (ass != Assembly.GetExecutingAssembly() && !lAssemblys.Contains(ass))
                {
                    lAssemblys.Add(ass);
                }
            }
            // Objects passed to the searching constructor add their own assemblies. This lets
            // handlers living in other libraries be found.
            if (_SearchObject != null)
            {
                foreach (object lItem in _SearchObject)
                {
                    ass = Assembly.GetAssembly(lItem.GetType());
                    if (!lAssemblys.Contains(ass))
                    {
                        lAssemblys.Add(ass);
                    }
                }
            }
            if (lAssemblys != null && lAssemblys.Count > 0)
            {
                lAssemblys.ForEach(this.searchAssembly);
            }
        }

        private void searchAssembly(Assembly pAssembly)
        {
            if (pAssembly == null)
            {
                return;
            }
            foreach (Type lItem in pAssembly.GetTypes())
            {
                // A type qualifies when it is a class carrying a DBLinkAttribute, inherited
                // attributes included, whose mLinkType is the concrete armor type or its direct
                // base type. Example: with FooArmorEx : FooArmor, a link declared for FooArmor is
                // also picked up, but one declared for a grandparent is not.
                if (lItem.IsClass && lItem.IsDefined(typeof(DBLinkAttribute), true))
                {
                    object[] lHandlers = lItem.GetCustomAttributes(typeof(DBLinkAttribute), true);
                    if (lHandlers.Length > 0)
                    {
                        foreach (object lHandle in lHandlers)
                        {
                            DBLinkAttribute lLink = lHandle as DBLinkAttribute;
                            if (lLink.mLinkType == this.GetType())
                            {
                                // Each handler type is stored once. A duplicate moves on to the
                                // next attribute, and the first match breaks out, so several
                                // matching attributes still add the type only once.
                                if (_LinkObject.Contains(lItem))
                                {
                                    continue;
                                }
                                _LinkObject.Add(lItem);
                                break;
                            }
                            else if(lLink.mLinkType==this.GetType().BaseType)
                            {
                                if (_LinkObject.Contains(lItem))
                                {
                                    continue;
                                }
                                _LinkObject.Add(lItem);
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 插入时，调用的连接
        /// </summary>
        /// <param name="pLinkData"></param>
        /// <param name="pTrans"></param>
        protected void callLinkInsert(object pLinkData, IDbTransaction pTrans)
        {
            if (_LinkObject == null || _LinkObject.Count <= 0)
            {
                return;
            }
            foreach (Type lType in _LinkObject)
            {
                // A fresh handler is created for each call through its public parameterless
                // constructor, so handlers keep no state between calls. The type must implement
                // IDBLink for the call below to work.
                IDBLink lLink = Activator.CreateInstance(lType) as IDBLink;
                try
                {
                    lLink.linkInsert(this, pLinkData, pTrans);
                }
                finally
                {
                    // The handler is disposed even when it throws. The exception then reaches the
                    // wrapper, which rolls back a transaction it owns and rethrows.
                    lLink.Dispose();
                }
            }
        }

        /// <summary>
        /// 修改时，调用的连接
        /// </summary>
        /// <param name="pLinkData"></param>
        /// <param name="pTrans"></param>
        protected void callLinkUpdate(object pLinkData, IDbTransaction pTrans)
        {
            if (_LinkObject == null || _LinkObject.Count <= 0)
            {
                return;
            }
            foreach (Type lType in _LinkObject)
            {
                IDBLink lLink = Activator.CreateInstance(lType) as IDBLink;
                try
                {
                    lLink.linkUpdate(this, pLinkData, pTrans);
                }
                finally
                {
                    lLink.Dispose();
                }
            }
        }

        /// <summary>
        /// 删除时，调用的连接
        /// </summary>
        /// <param name="pLinkData"></param>
        /// <param name="pTrans"></param>
        protected void callLinkDelete(object pLinkData, IDbTransaction pTrans)
        {
            if (_LinkObject == null || _LinkObject.Count <= 0)
            {
                return;
            }
            foreach (Type lType in _LinkObject)
            {
                IDBLink lLink = Activator.CreateInstance(lType) as IDBLink;
                try
                {
                    lLink.linkDelete(this, pLinkData, pTrans);
                }
                finally
                {
                    lLink.Dispose();
                }
            }
        }

        /// <summary>
        /// 查询时，调用的连接
        /// </summary>
        /// <param name="pLinkData"></param>
        /// <param name="pTrans"></param>
        public void callLinkSelect(object pLinkData, IDbTransaction pTrans = null)
        {
            // Unlike the protected callers, this public entry point runs discovery itself, so
            // select links work even when no write wrapper has run first.
            searchLink(false);
            if (_LinkObject == null || _LinkObject.Count <= 0)
            {
                return;
            }
            foreach (Type lType in _LinkObject)
            {
                IDBLink lLink = Activator.CreateInstance(lType) as IDBLink;
                try
                {
                    lLink.linkSelect(this, pLinkData, pTrans);
                }
                finally
                {
                    lLink.Dispose();
                }
            }
        }

        /// <summary>
        /// 删除前，调用的连接检查
        /// </summary>
        /// <param name="pLinkData"></param>
        /// <param name="pTrans"></param>
        protected string callLinkDeleteCheck(object pLinkData, IDbTransaction pTrans)
        {
            if (_LinkObject == null || _LinkObject.Count <= 0)
            {
                return string.Empty;
            }
            foreach (Type lType in _LinkObject)
            {
                IDBLink lLink = Activator.CreateInstance(lType) as IDBLink;
                try
                {
                    // Handlers are asked in discovery order. The first non-empty message stops the
                    // loop and is returned (the finally block still disposes that handler), and
                    // later handlers are never created.
                    string lInfo=lLink.linkDeleteCheck(this, pLinkData, pTrans);
                    if (string.IsNullOrEmpty(lInfo))
                    {
                    }
                    else
                    {
                        return lInfo;
                    }
                }
                finally
                {
                    lLink.Dispose();
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Default link callbacks do nothing. pLinkSender is the armor that raised the call and
        /// pLinkData is its entity.
        /// </summary>
        public virtual void linkInsert(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
             
        }

        public virtual void linkUpdate(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
             
        }

        public virtual void linkDelete(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
             
        }

        public virtual void linkSelect(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
             
        }

        /// <summary>
        /// An empty string means no objection to the delete; any other text becomes the failure
        /// message of deleteAndCallLink.
        /// </summary>
        public virtual string linkDeleteCheck(object pLinkSender, object pLinkData, IDbTransaction pTrans)
        {
            return string.Empty;
        }

        /// <summary>
        /// 插入数据和调用链接
        /// </summary>
        /// <param name="pData">数据</param>
        /// <param name="pTran">事务</param>
        public virtual void insertAndCallLink(T pData, IDbTransaction pTran = null,bool pNotCheckKeyExist=false)
        {
            try
            {
                searchLink(false);
                // Transaction ownership rule: only when the caller passes no transaction does this
                // method begin, commit and roll back. A supplied transaction is attached through
                // the mTran setter and left open for the caller to finish.
                if (pTran == null)
                {
                    beginTran();
                }
                else
                {
                    mTran = pTran;
                }
                // On a single insert, as on a batch, linked handlers run after the main row is
                // inserted, inside the same transaction.
                insertAndSubmitInternal(pData,false,pNotCheckKeyExist);
                callLinkInsert(pData, mTran);
                if (pTran == null)
                {
                    commitTran();
                }
                // This event fires even when the caller owns the transaction and has not committed
                // it yet.
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(DataRowState.Added));
                }
            }
            catch(Exception ex)
            {
                if (pTran == null)
                {
                    rollbackTran();
                }
                throw ex;
            }
        }

        /// <summary>
        /// 批量插入数据和调用链接
        /// </summary>
        /// <param name="pEntitys"></param>
        /// <param name="pTran"></param>
        public virtual void insertAllAndCallLink(List<T> pEntitys, IDbTransaction pTran = null)
        {
            try
            {
                searchLink(false);
                if (pTran == null)
                {
                    beginTran();
                }
                else
                {
                    mTran = pTran;
                }
                //先提交保证主表插入成功
                insertAllAndSubmit(pEntitys);
                //如果成功再提交从表
                foreach (T lData in pEntitys)
                {
                    callLinkInsert(lData, mTran);
                }
                if (pTran == null)
                {
                    commitTran();
                }
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(DataRowState.Added));
                }
            }
            catch (Exception ex)
            {
                if (pTran == null)
                {
                    rollbackTran();
                }
                throw ex;
            }
        }

        /// <summary>
        /// 修改数据和链接
        /// </summary>
        /// <param name="pData"></param>
        /// <param name="pTran"></param>
        public virtual void updateAndCallLink(T pData, IDbTransaction pTran = null)
        {
            try
            {
                searchLink(false);
                if (pTran == null)
                {
                    beginTran();
                }
                else
                {
                    mTran = pTran;
                }
                // For updates, linked handlers run before the main row is written, which is the
                // reverse of the insert order.
                callLinkUpdate(pData, mTran);
                updateAndSubmitInternal(pData,false);
                if (pTran == null)
                {
                    commitTran();
                }
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(DataRowState.Modified));
                }
            }
            catch (Exception ex)
            {
                if (pTran == null)
                {
                    rollbackTran();
                }
                throw ex;
            }
        }

        /// <summary>
        /// 删除数据和链接
        /// </summary>
        /// <param name="pData"></param>
        /// <param name="pTran"></param>
        /// <returns></returns>
        public virtual SuccessFailResult<int> deleteAndCallLink(T pData, IDbTransaction pTran = null)
        {
            try
            {
                searchLink(false);
                // The delete check runs before any transaction is begun and is given no
                // transaction, even when the caller supplied one. A non-empty message returns a
                // fail result without touching the database.
                string lCheckInfo=callLinkDeleteCheck(pData, null);
                if (string.IsNullOrEmpty(lCheckInfo))
                {

                }
                else
                {
                    return SuccessFailResult<int>.createFailResult(lCheckInfo);
                }
              
                if (pTran == null)
                {
                    beginTran();
                }
                else
                {
                    mTran = pTran;
                }
                // Linked deletes run before the main row is deleted, inside the same transaction.
                callLinkDelete(pData, mTran);
                SuccessFailResult<int> lResult = deleteAndSubmit(pData);
                // A failed delete is reported through the result, not an exception. It is rolled
                // back only when this method owns the transaction.
                if (lResult.mResult == EMSuccessFail.fail)
                {
                    if (pTran == null)
                    {
                        rollbackTran();
                    }
                }
                else
                {
                    if (pTran == null)
                    {
                        commitTran();
                        // The Deleted event is raised only for an owned transaction, after
                        // commitTran has already raised its own Added event.
                        if (eAutoDataChanged != null)
                        {
                            eAutoDataChanged(this, new DADataAutoChangedEventArgs(DataRowState.Deleted));
                        }
                    }
                }
                return lResult;
            }
            catch (Exception ex)
            {
                if (pTran == null)
                {
                    rollbackTran();
                }
                // Unlike the insert and update wrappers, exceptions here are turned into a fail
                // result instead of being rethrown.
                return SuccessFailResult <int>.createFailResult(ex);
            }
        }

        #endregion Link动态链接库

        #region 数据库访问公共函数
        /// <summary>
        /// The connection properties forward to the agent and throw once Dispose has cleared
        /// mDBAgent.
        /// </summary>
        public string mConnectionString
        {
            get
            {
                return mDBAgent.connectionString;
            }
        }

        public DbConnection mConnection
        {
            get
            {
                return mDBAgent.connection;
            }
        }

        public ConnectionManager mConnectionManager
        {
            get
            {
                return mDBAgent.mConnectionManager;
            }
        }

        /// <summary>
        /// 创建连接对象
        /// </summary>
        /// <param name="pDbType"></param>
        /// <param name="pConnection"></param>
        /// <returns></returns>
        public SuccessFailResult createConnectionManager(SupportDb pDbType, DbConnection pConnection)
        {
            // Switching the database type replaces mFunctions but keeps mStatistics and mOutput.
            // An existing agent is reused as is. Only a newly created agent gets
            // parseClassAttribute, because the table name and join live on the agent.
            mDBType = pDbType;
            mFunctions = getArmorFunctionObject(pDbType);
            if (mDBAgent != null)
            {
                return mDBAgent.createConnectionManager(pDbType, pConnection);
            }
            else
            {
                mDBAgent = DBAgentFactory.getDBAgent(pDbType);
                parseClassAttribute();
                return mDBAgent.createConnectionManager(pDbType, pConnection);
            }
        }

        public void beginTran()
        {
            mDBAgent.beginTransaction();
        }

        /// <summary>
        /// The getter exposes the agent's current transaction. The setter ignores null and rebinds
        /// the agent to the given transaction, which must be a DbTransaction or the cast throws,
        /// and turns a failed bind into a DBProxyException.
        /// </summary>
        public IDbTransaction mTran
        {
            get
            {
                return mDBAgent.dbTran;
            }
            set
            {
                if (value==null)
                {
                    return;
                }
                SuccessFailResult lResult=mDBAgent.createConnectionManager(mDBType, (DbTransaction)value);
                if (lResult.mResult == EMSuccessFail.fail)
                {
                    throw new DBProxyException(lResult.mInfo);
                }
            }
        }

        public void commitTran()
        {
            // After every commit an Added event is raised whatever kind of change was made.
            mDBAgent.commitTransaction(true);
            if (eAutoDataChanged != null)
            {
                eAutoDataChanged(this, new DADataAutoChangedEventArgs(DataRowState.Added));
            }
        }

        public void rollbackTran()
        {
            // The null check lets this run from catch blocks even after Dispose has cleared the
            // agent.
            if (mDBAgent != null)
            {
                mDBAgent.rollbackTransaction(true);
            }
        }

        /// <summary>
        /// These events are static, so they are shared by every armor of the same closed type
        /// DbArmorBase&lt;T&gt;, and handlers stay attached until removed.
        /// </summary>
        public static event EventHandler<DADataAutoChangedEventArgs> eAutoDataChanged;

        public static event EventHandler<DADataManualChangedEventArgs> eManualDataChanged;

        internal void autoRaiseDataChangedEvent(DataRowState pChangedState, EntityBase pChangedEntity)
        {
            // Per-entity events are suppressed while the agent has an open transaction. The
            // transactional wrappers raise one event after commit instead.
            if (mDBAgent.dbTran == null)
            {
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(pChangedState, pChangedEntity));
                }
            }
        }

        /// <summary>
        /// Manual channel for callers that change data outside the armor and want listeners told.
        /// </summary>
        public static void manualRaiseDataChangedEvent(object sender, DataRowState pChangedState)
        {
            if (eManualDataChanged != null)
            {
                eManualDataChanged(sender, new DADataManualChangedEventArgs(pChangedState));
            }
        }

        /// <summary>
        /// Page size is stored on the agent. It reads 0 without an agent, and a set without an
        /// agent is dropped.
        /// </summary>
        public int mPageSize
        {
            get
            {
                if (this.mDBAgent != null)
                {
                    return this.mDBAgent.pageSize;
                }
                return 0;
            }
            set
            {
                if (this.mDBAgent != null)
                {
                    this.mDBAgent.pageSize = value;
                }
            }
        }

        /// <summary>
        /// Only stored and returned here.
        /// </summary>
        private int _IntervalReadMost;
        public int mIntervalReadMost
        {
            get
            {
                return _IntervalReadMost;
            }
            set
            {
                _IntervalReadMost = value;
            }
        }
        #endregion 数据库访问公共函数

        #region DBArmor通用字段成员及数据函数

        /// <summary>
        /// 并非真正的条件结构，为私有的条件结构
        /// </summary>
        private T _Condition;

        /// <summary>
        /// 查询条件，任何对该实例的赋值将反映该实例
        /// </summary>
        public T mCondition
        {
            // Created on first access and then reused. Callers set properties on it, and
            // addDefindCondition reads them as condition values, or as the lower bound of a range.
            get
            {
                if (this._Condition == null)
                {
                    this._Condition = this.getEmptyData();
                }
                return _Condition;
            }

        }

        /// <summary>
        /// 并非真正的条件结构，为私有的条件结构
        /// </summary>
        private T _ConditionFellow;

        /// <summary>
        /// 从条件结构，任何对该实例的赋值将反映该实例
        /// </summary>
        public T mConditionFellow
        {
            // Companion condition row. addDefindCondition uses its property values as the upper
            // bound of Between and NotBetween conditions, paired with mCondition as the lower.
            get
            {
                if (this._ConditionFellow == null)
                {
                    this._ConditionFellow = this.getEmptyData();
                }
                return _ConditionFellow;
            }

        }

        /// <summary>
        /// 并非真正的实例,默认数据结构
        /// </summary>
        private T _DefaultData;

        /// <summary>
        /// 默认数据，任何对该实例的赋值将反映该实例
        /// </summary>
        public T mDefaultData
        {
            // Created on first access. submit() writes it out according to its row state, and
            // createMultiUpdateParameter reads its values for multi-row updates.
            get
            {
                if (this._DefaultData == null)
                {
                    this._DefaultData = this.getEmptyData();
                }
                return _DefaultData;
            }
            set
            {
                this._DefaultData = value;
            }
        }

        /// <summary>
        /// 创建默认数据
        /// </summary>
        public void createDefaultData(DataRowState pState,object pCreaterType=null)
        {
            // Replaces any current default row with a fresh one in the given state, so submit()
            // routes it to insert, delete or update.
            _DefaultData = getEmptyData(pCreaterType);
            _DefaultData.mRowState = pState;
        }

        /// <summary>
        /// 创建默认数据
        /// </summary>
        public void createDefaultData(object pCreaterType=null)
        {
            _DefaultData = getEmptyData(pCreaterType);
            // Same as above but leaves the row state to autoSetChanged instead of taking it as an
            // argument.
            _DefaultData.autoSetChanged();
        }

        /// <summary>
        /// 将当前的默认数据加到默认列表中
        /// </summary>
        public void addDefaultToList()
        {
            // The current default row is added by reference. Call createDefaultData again before
            // filling the next row, otherwise the same instance is added and changed twice.
            if (this._DefaultData != null)
            {
                if (mDefaultList == null)
                {
                    this.mDefaultList = new DBList<T>();
                }
                this.mDefaultList.Add(this._DefaultData);
            }
        }

        protected DBList<T> mDefaultList = null;

        /// <summary>
        /// 根据默认数据影响数据，默认数据包括kpi以null值为条件，默认数据包括uniques的内容
        /// </summary>
        public SuccessFailResult<int> submit(string pSubsetName = "")
        {
            // A queued list takes precedence over the single default row. The list is cleared and
            // dropped whether or not the submit succeeded, while _DefaultData is left untouched in
            // that branch.
            if (this.mDefaultList != null && this.mDefaultList.Count > 0)
            {
                SuccessFailResult<int> lResult = this.submit(this.mDefaultList, pSubsetName);
                this.mDefaultList.Clear();
                this.mDefaultList = null;
                return lResult;
            }
            if (_DefaultData == null)
            {
                throw new DBArmorException("未创建默认数据，请使用createDefaultData来创建默认数据，正确赋值后，再提交数据");
            }
            // The single default row is submitted, then cleared whatever the result, so a failed
            // row must be built again.
            SuccessFailResult<int> lResult1 =this.submit(_DefaultData, pSubsetName);
            _DefaultData = default(T);
            return lResult1;
        }

        /// <summary>
        /// 清除条件类
        /// </summary>
        public void clearCondition()
        {
            // Only the agent's condition list is cleared. The mCondition and mConditionFellow rows
            // keep their values.
            this.mDBAgent.clearCondition();
        }

        private string _TableName;

        /// <summary>
        /// 表名，赋值时同步到数据代理
        /// </summary>
        public string mTableName
        {
            get
            {
                return _TableName;
            }
            set
            {
                // The name is copied to the agent only when one exists. parseClassAttribute also
                // writes objectName directly after setting this.
                _TableName = value;
                if (this.mDBAgent != null)
                {
                    this.mDBAgent.objectName = _TableName;
                }
            }
        }

        public SupportDb currentDBType
        {
            get
            {
                return mDBType;
            }
            set
            {
                mDBType = value;
            }
        }

        #endregion DBArmor通用字段成员及数据函数
         
        #region 构造函数和析造函数

        /// <summary>
        /// 禁止外部对像使用此构造函数
        /// </summary>
        /// <param name="pDefault"></param>
        public DbArmorBase(bool pDefault)
        {
            // Every other constructor chains through this one, so the strong-name check runs
            // before any member is set up.
            if (MyStrongNamePermission.strongNamePermission() == false)
            {
                throw new SecurityException("强名称验证无效");
            }
        }

        /// <summary>
        /// 请务必调用parseClassAttribute,请继承该类，并重写此类,此方法没有搜索Link类
        /// </summary>
        protected DbArmorBase()
            : this(true)
        {
            // The agent is created without a connection. createConnectionManager later supplies
            // one and reuses this agent, and no link search happens here.
            this.mDBType = SupportDb.sqlServer;
            this.mFunctions = this.getArmorFunctionObject(mDBType);
            this.mOutput = new DBOutput<T>(this);
            this.mStatistics = this.getDBArmorStatistics(mDBType);
            this.mDBAgent=DBAgentFactory.getDBAgent(mDBType);
            this.parseClassAttribute();
        }

        /// <summary>
        /// 请务必调用parseClassAttribute,请继承该类，并重写此类
        /// </summary>
        /// <param name="currentDBType"></param>
        /// <param name="pConnectionString"></param>
        public DbArmorBase(SupportDb currentDBType, string pConnectionString)
            : this(true)
        {
            this.mDBType = currentDBType;

            this.mFunctions = this.getArmorFunctionObject(mDBType);
            this.mOutput = new DBOutput<T>(this);
            this.mStatistics = this.getDBArmorStatistics(mDBType);
            this.mDBAgent = DBAgentFactory.getDBAgent(mDBType);
            // The connection is set up before parseClassAttribute, which needs a non-null agent
            // because it writes the table name and join settings into it.
            this.mDBAgent.createConnectionManager(mDBType,pConnectionString);
            this.parseClassAttribute();

        }

        /// <summary>
        /// 请务必调用parseClassAttribute,请继承该类，并重写此类
        /// </summary>
        /// <param name="currentDBType"></param>
        /// <param name="pConnection"></param>
        public DbArmorBase(SupportDb currentDBType, IDbConnection pConnection)
            : this(true)
        {
            this.mDBType = currentDBType;

            this.mFunctions = this.getArmorFunctionObject(mDBType);
            this.mOutput = new DBOutput<T>(this);
            this.mStatistics = this.getDBArmorStatistics(mDBType);
            this.mDBAgent = DBAgentFactory.getDBAgent(mDBType);
            this.mDBAgent.createConnectionManager(currentDBType, (DbConnection)pConnection);
            this.parseClassAttribute();

        }

        private List<object> _SearchObject;
        /// <summary>
        /// pSearchAssembly是否对这些类搜索相应的DBLink
        /// </summary>
        /// <param name="currentDBType"></param>
        /// <param name="pConnectionString"></param>
        /// <param name="pSearchLink"></param>
        /// <param name="pSearchObject"></param>
        public DbArmorBase(SupportDb currentDBType, string pConnectionString, bool pSearchLink, List<object> pSearchObject = null)
            : this(currentDBType, pConnectionString)
        {
            // Links are discovered at construction only when pSearchLink is true. Otherwise the
            // wrappers discover them lazily and without the extra search objects.
            if (pSearchLink)
            {
                _SearchObject = pSearchObject;
                searchLink(false);
            }
           
        }

        /// <summary>
        /// The first pass looks only at attributes declared on T itself. If neither DBView nor
        /// DBTable is found, it retries once with inherited attributes. Example: for Child : Parent
        /// with DBTable("P") on Parent, the first pass finds nothing and the second sets the table
        /// to "P". DBView wins over DBTable, and with neither the name stays null and the switches
        /// keep their defaults.
        /// </summary>
        protected void parseClassAttribute(bool pCheckHerit=false)
        {
            //下面是给表名赋值
            Type lType = typeof(T);
            if (lType.IsDefined(typeof(DBViewAttribute), pCheckHerit))
            {
                object[] handlers = lType.GetCustomAttributes(typeof(DBViewAttribute), true);
                if (handlers.Length > 0)
                {
                    DBViewAttribute log = handlers[0] as DBViewAttribute;

                    this.mTableName = log.mTableName;
                    this.mDBAgent.objectName = this.mTableName;
                    // A view disables every write and turns off original-value tracking. mIsDBView
                    // makes the write methods throw.
                    this.mDisableInsert = true;
                    this.mDisableUpdate = true;
                    this.mDisableDelete = true;
                    this.mUseOriginalValue = false;
                    this.mIsDBView=true;
                }
            }
            else if (lType.IsDefined(typeof(DBTableAttribute), pCheckHerit))
            {
                object[] handlers = lType.GetCustomAttributes(typeof(DBTableAttribute), true);
                if (handlers.Length > 0)
                {
                    DBTableAttribute log = handlers[0] as DBTableAttribute;
                    this.mTableName = log.mTableName;
                    this.mDBAgent.objectName = this.mTableName;
                    this.mDisableInsert = false;
                    this.mDisableUpdate = false;
                    this.mDisableDelete = false;
                    this.mUseOriginalValue = log.mUseOriginalValue;
                    this.mIsDBView = false;
                    //解析继承类
                    if (log.mJoinParent)
                    {
                        // For a joined table, the base class's DBTable name becomes the second
                        // table, and the key fields are registered with the agent. If the base
                        // class has no DBTable, no join is configured.
                        HandleResult<string> lResult = paraseParentClass(lType.BaseType);
                        if (lResult.mResult == EMHandleResult.done)
                        {
                            this.mDBAgent.setJoin(log.mJoinParent, lResult.mValue, log.mJoinTarget);
                            addKeyField();
                        }
                    }
                }
            }
            else
            {
                if (!pCheckHerit)
                {
                    parseClassAttribute(true);
                }
            }
        }

        /// <summary>
        /// 解析父类并获得表名
        /// </summary>
        /// <param name="pType"></param>
        /// <returns></returns>
        protected HandleResult<string> paraseParentClass(Type pType)
        {
            // Returns done with the base class's table name, or fail when no DBTable attribute is
            // found on it or its ancestors.
            if (pType.IsDefined(typeof(DBTableAttribute), true))
            {
                object[] lHandlers = pType.GetCustomAttributes(typeof(DBTableAttribute), true);
                if (lHandlers.Length > 0)
                {
                    DBTableAttribute log = lHandlers[0] as DBTableAttribute;
                    string lTableName = log.mTableName;
                    return new HandleResult<string>(EMHandleResult.done, lTableName);
                }
            }
            return new HandleResult<string>(EMHandleResult.fail);
        }

        /// <summary>
        /// On finalization, pDisposing is false, so only references are cleared and managed members
        /// are not disposed.
        /// </summary>
        ~DbArmorBase()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private bool _disposed = false;

        /// <summary>
        /// Repeated calls do nothing. _disposed is set in finally, so a failure while disposing
        /// still marks the object disposed. Afterwards, members that reach mDBAgent throw
        /// NullReferenceException.
        /// </summary>
        protected virtual void Dispose(bool pDisposing)
        {
            if (this._disposed)
            {
                return;
            }
            try
            {
                if (pDisposing)
                {
                    if (this.mDBAgent != null)
                    {
                        this.mDBAgent.Dispose();
                    }
                    if (this._LinkObject != null)
                    {
                        this._LinkObject.Clear();
                    }
                    if (this._Condition != null)
                    {
                        this._Condition.Dispose();
                    }
                    if (this._ConditionFellow != null)
                    {
                        this._ConditionFellow.Dispose();
                    }
                    if (this._DefaultData != null)
                    {
                        this._DefaultData.Dispose();
                    }
                    if (this.mDefaultList != null)
                    {
                        this.mDefaultList.Dispose();
                    }
                }

                this.mDefaultList = null;
                this._DefaultData = default(T);
                this.mFunctions = null;
                this.mDBAgent = null;
                _LinkObject = null;
                this.mStatistics = null;
                this.mOutput = null;
                this._Condition = default(T);
                this._ConditionFellow = default(T);
            }
            finally
            {
                this._disposed = true;
            }
        }


        #endregion 构造函数和析造函数
         
        #region DAO操作

        /// <summary>
        /// 提交变化记录
        /// </summary>
        /// <param name="pEntity"></param>
        /// <param name="pSubsetName"></param>
        /// <returns></returns>
        public SuccessFailResult<int> submit(T pEntity, string pSubsetName = "")
        {
            // The public single-entity submit raises per-entity change events and checks key
            // existence on insert.
            return submitInternal(pEntity, true, pSubsetName, false);
        }

        /// <summary>
        /// 提交变化记录
        /// </summary>
        /// <param name="pEntity"></param>
        /// <param name="pRaiseEvent"></param>
        /// <param name="pSubsetName"></param>
        /// <param name="pNotCheckKeyExist"></param>
        /// <returns></returns>
        internal SuccessFailResult<int> submitInternal(T pEntity, bool pRaiseEvent,string pSubsetName = "", bool pNotCheckKeyExist = false)
        {
            // Checks run in this order: null, view, then debug mode, which reports success without
            // any database call. Unchanged or Detached rows return an unknown result with 0 and
            // write nothing.
            if (pEntity == null)
            {
                throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
            }
            if (mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            switch (pEntity.mRowState)
            {
                case DataRowState.Added:
                    // pNotCheckKeyExist is passed through so callers that have already checked the
                    // key, such as autoUpdateOrInsert, can skip the existence test.
                    if (mFunctions.insertByKey(pEntity, pRaiseEvent, pNotCheckKeyExist, false) == false)
                    {
                        return SuccessFailResult<int>.createFailResult(this.info);
                    }
                    // The row state is committed only after a successful call. On failure it stays
                    // as it was so the calling wrapper can roll it back.
                    commitStateChanged(pEntity);
                    break;
                case DataRowState.Deleted:
                    if (mFunctions.deleteByKey(pEntity, pRaiseEvent) == false)
                    {
                        return SuccessFailResult<int>.createFailResult(this.info);
                    }
                    commitStateChanged(pEntity);
                    break;
                case DataRowState.Modified:
                    if (mFunctions.updateByKey(pEntity, pRaiseEvent, pSubsetName) == false)
                    {
                        return SuccessFailResult<int>.createFailResult(this.info);
                    }
                    commitStateChanged(pEntity);
                    break;
                default:
                    return new SuccessFailResult<int>(EMSuccessFail.unknown, 0);
            }
            // The count is the agent's affectedRecord from the last executed command.
            return SuccessFailResult<int>.createSuccessResult(this.mDBAgent.affectedRecord);
        }

        /// <summary>
        /// 插入数据（注意，只支持为自动递增标识的记录）将返回ID列
        /// </summary>
        /// <param name="pEntity"></param>
        public SuccessFailResult<int> insertAndSubmit(T pEntity, bool pNotCheckKeyExist = false)
        {
            return insertAndSubmitInternal(pEntity, true, pNotCheckKeyExist);
        }

        /// <summary>
        /// 插入数据（注意，只支持为自动递增标识的记录）将返回ID列
        /// </summary>
        /// <param name="pEntity"></param>
        internal SuccessFailResult<int> insertAndSubmitInternal(T pEntity, bool pRaiseEvent, bool pNotCheckKeyExist)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (mDisableInsert)
            {
                throw new DBProxyException("本对像插入功能被禁用");
            }
            if (pEntity == null)
            {
                throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
            }
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }

            //未添加状态需要设置
            EntityBase lEntity = pEntity;
            // The row is forced to Added whatever its previous state, so submitInternal takes the
            // insert branch. rollbackChanged undoes this on failure. In debug mode the method
            // returns before the state is touched.
            lEntity.mRowState = DataRowState.Added;
            //提交之后状态调整
            SuccessFailResult<int> lResult = this.submitInternal(pEntity, pRaiseEvent,string.Empty, pNotCheckKeyExist);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                lEntity.rollbackChanged();
            }
            return lResult;
        }

        /// <summary>
        /// 批量插入数据(以事务的形式插入)，如果出现大量访问此数据库，请先调用beginInsert方法(必须)，再调用insertAll方法，请参考本类说明的例子
        /// </summary>
        /// <param name="pEntitys"></param>
        /// <param name="pSubsetName"></param>
        /// <param name="disableTran">不使用事务</param>
        /// <returns></returns>
        public virtual SuccessFailResult<int> insertAllAndSubmit(List<T> pEntitys, string pSubsetName = "", bool disableTran = false)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("The view class to like does not support this operation");
            }
            if (mDisableInsert)
            {
                throw new DBProxyException("To insert function is disabled");
            }
            // Entities are marked for insert before the debug check, so in debug mode they remain
            // marked although nothing was written.
            pEntitys.ForEach(p => p.setInsertNotEvent(true));
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            // disableTran is handed on to executeSqlString in the list submit.
            SuccessFailResult<int> lResult = this.submit(pEntitys, pSubsetName,disableTran);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                pEntitys.ForEach(this.rollbackStateChanged);
            }
            return lResult;
        }

        /// <summary>
        /// 更新数据
        /// </summary>
        /// <param name="pEntity"></param>
        public virtual SuccessFailResult<int> updateAndSubmit(T pEntity)
        {
            return updateAndSubmitInternal(pEntity, true);
        }

        /// <summary>
        /// 更新数据
        /// </summary>
        /// <param name="pEntity"></param>
        public virtual SuccessFailResult<int> updateAndSubmitInternal(T pEntity, bool pRaiseEvent)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (mDisableUpdate)
            {
                throw new DBProxyException("本对像插入功能被禁用");
            }
            if (pEntity == null)
            {
                throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
            }
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            //未添加状态需要设置
            EntityBase lEntity = pEntity;
            // Forcing Modified makes submitInternal build an update by key; a failure rolls the
            // state back.
            lEntity.mRowState = DataRowState.Modified;
            //提交之后状态调整
            SuccessFailResult<int> lResult = this.submitInternal(pEntity, pRaiseEvent);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                lEntity.rollbackChanged();
            }
            return lResult;
        }

        /// <summary>
        /// 批量更新，没有事务
        /// </summary>
        /// <param name="pEntitys"></param>
        /// <returns></returns>
        public virtual SuccessFailResult<int> updateAllAndSubmit(List<T> pEntitys)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (mDisableUpdate)
            {
                throw new DBProxyException("本对像插入功能被禁用");
            }
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            // Unlike insertAllAndSubmit, entities are marked only after the debug check, so debug
            // mode leaves their states alone.
            pEntitys.ForEach(p => p.setUpdateNotEvent(false));
            SuccessFailResult<int> lResult = this.submit(pEntitys);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                pEntitys.ForEach(this.rollbackStateChanged);
            }
            return lResult;
        }

        /// <summary>
        /// 删除
        /// </summary>
        /// <param name="pEntity"></param>
        public virtual SuccessFailResult<int> deleteAndSubmit(T pEntity,bool pRaiseEvent=true)
        {
            return deleteAndSubmitInternal(pEntity, pRaiseEvent);
        }

        /// <summary>
        /// 删除
        /// </summary>
        /// <param name="pEntity"></param>
        internal virtual SuccessFailResult<int> deleteAndSubmitInternal(T pEntity,bool pRaiseEvent)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (mDisableDelete)
            {
                throw new DBProxyException("本对像删除功能被禁用");
            }
            if (pEntity == null)
            {
                throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
            }
            //未添加状态需要设置
            EntityBase lEntity = pEntity;
            // The Deleted state is set before the debug check, so in debug mode the entity stays
            // marked Deleted without being removed from the database.
            lEntity.mRowState = DataRowState.Deleted;
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            //提交之后状态调整
            SuccessFailResult<int> lResult = this.submitInternal(pEntity, pRaiseEvent);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                lEntity.rollbackChanged();
            }
            return lResult;
        }

        /// <summary>
        /// 删除
        /// </summary>
        /// <param name="pEntitys"></param>
        public SuccessFailResult<int> deleteAllAndSubmit(List<T> pEntitys,bool pRaiseEvent=true)
        {
            return deleteAllAndSubmitInternal(pEntitys, pRaiseEvent);
        }

        internal SuccessFailResult<int> deleteAllAndSubmitInternal(List<T> pEntitys, bool pRaiseEvent)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            if (mDisableDelete)
            {
                throw new DBProxyException("本对像删除功能被禁用");
            }
            if (this.mDebugMode)
            {
                return SuccessFailResult<int>.mSuccessResult;
            }
            pEntitys.ForEach(p => p.setDeleteNotEvent());
            //提交之后状态调整
            SuccessFailResult<int> lResult = this.submitInternal(pEntitys, pRaiseEvent);
            if (lResult.mResult == EMSuccessFail.fail)
            {
                pEntitys.ForEach(this.rollbackStateChanged);
            }
            return lResult;
        }

        /// <summary>
        /// 提交数据列表中有变化的记录
        /// </summary>
        /// <param name="pEntitys"></param>
        public SuccessFailResult<int> submit(DBList<T> pEntitys, string pSubsetName = "")
        {
            return submitInternal(pEntitys, true, pSubsetName);
        }

        /// <summary>
        /// 只提交记录状态为改变状态的数据，其余的均会被忽略
        /// </summary>
        /// <param name="pEntitys"></param>
        public SuccessFailResult<int> submitInternal(DBList<T> pEntitys, bool pRaiseEvent, string pSubsetName = "")
        {
            // The combined row state is read before submitting. The inner submit raises its own
            // change event, and a second event with this combined state follows on success after
            // pEntitys.recycle().
            List<T> lDataList = pEntitys.getSubmitList();
            DataRowState lRowState = pEntitys.getComprehensiveDataRowState();
            SuccessFailResult<int> lResult = this.submit(lDataList, pSubsetName);
            if (lResult.mResult == EMSuccessFail.success)
            {
                pEntitys.recycle();
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(lRowState));
                }
                return SuccessFailResult<int>.createSuccessResult(this.mDBAgent.affectedRecord);
            }
            else
            {
                return lResult;
            }
        }

        /// <summary>
        /// 提交数据
        /// </summary>
        /// <param name="pEntitys"></param>
        /// <param name="pSubsetName">指定只提交的数据子集</param>
        /// <param name="disableTran">不使用事务</param>
        public SuccessFailResult<int> submit(List<T> pEntitys, string pSubsetName = "", bool disableTran =false)
        {
            return submitInternal(pEntitys, true, pSubsetName,disableTran);
        }

        /// <summary>
        /// One statement per entity is added to the agent, and one executeSqlString call runs them
        /// all. The isSubmit flag passed to addSqlString turns true once more than 1000 statements
        /// have been counted and then falls back to false. Example: after the 1001st statement the
        /// counter resets to 0, and only the next appended statement carries true. Joined-table
        /// inserts and updates count up to two statements per entity.
        /// </summary>
        public SuccessFailResult<int> submitInternal(List<T> pEntitys, bool pRaiseEvent, string pSubsetName = "", bool disableTran = false)
        {
            if (this.mIsDBView)
            {
                throw new DBProxyException("视图类的对像不支持此操作");
            }
            // lUpdate records whether any statement was added. Without one nothing executes, yet
            // the event is still raised and success is returned with the agent's previous
            // affectedRecord.
            bool lUpdate = false;

            bool isSubmit = false;
            int iCount = 0;
            DataRowState lChangedState = DataRowState.Unchanged;
            foreach (T lItem in pEntitys)
            {
                if (lItem == null)
                {
                    throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
                }
                // Parameters and conditions are cleared per entity so one entity's values never
                // end up in the next statement.
                mDBAgent.clearElement();
                switch (lItem.mRowState)
                {
                    case DataRowState.Added:
                        // An entity of a disabled kind is skipped without error and keeps its
                        // state. continue also bypasses the batch counter check below.
                        if (this.mDisableInsert)
                        {
                            continue;
                        }
                        //生成插入语句
                        if (this.mDBAgent.mJoinParent)
                        {
                            if (this.createParameterFromDataForParentClass(lItem, true,pSubsetName).mResult == EMHandleResult.success)
                            {
                                this.mDBAgent.addSqlString(this.mDBAgent.createInsert(true), isSubmit);
                                lUpdate = true;
                                isSubmit = false;
                                iCount++;
                                // DataRowState is a flags enum, so the combined state is built
                                // with OR. Example: starting from Unchanged (2), one insert (4)
                                // and one update (16) give 22.
                                lChangedState = lChangedState | System.Data.DataRowState.Added;
                            }
                            mDBAgent.clearElement();
                            if (this.createParameterFromDataForSubClass(lItem, true,pSubsetName).mResult == EMHandleResult.success)
                            {
                                this.mDBAgent.addSqlString(this.mDBAgent.createInsert(false), isSubmit);
                                lUpdate = true;
                                isSubmit = false;
                                iCount++;
                                lChangedState = lChangedState | System.Data.DataRowState.Added;
                            }
                        }
                        else
                        {
                            if (this.createParameterFromData(lItem, true, pSubsetName).mResult == EMHandleResult.success)
                            {
                                this.mDBAgent.addSqlString(this.mDBAgent.createInsert(false), isSubmit);
                                lUpdate = true;
                                isSubmit = false;
                                iCount++;
                                lChangedState = lChangedState | System.Data.DataRowState.Added;
                            }
                        }

                        break;
                    case DataRowState.Deleted:
                        if (this.mDisableDelete)
                        {
                            continue;
                        }
                        // A delete uses equality conditions on every DBKey property. A joined type
                        // also deletes from the second table under the same conditions.
                        this.addKeyCondition(lItem);
                        this.mDBAgent.addSqlString(this.mDBAgent.createDelete(), isSubmit);
                        if (this.mDBAgent.mJoinParent)
                        {
                            this.mDBAgent.addSqlString(this.mDBAgent.createDeleteSecondTable(), isSubmit);
                        }
                        lUpdate = true;
                        isSubmit = false;
                        iCount++;
                        lChangedState = lChangedState | System.Data.DataRowState.Deleted;
                        break;
                    case DataRowState.Modified:
                        if (this.mDisableUpdate)
                        {
                            continue;
                        }
                        if (this.mDBAgent.mJoinParent)
                        {
                            // Joined update: subclass fields are updated first, then the agent is
                            // cleared and the parent fields are updated. If the subclass update is
                            // not done, continue skips the parent update for that entity too.
                            HandleResult<string> lResult1 = this.createParameterFromDataForSubClass(lItem, false, pSubsetName);
                            this.addKeyCondition(lItem);
                            if (lResult1.mResult == EMHandleResult.success)
                            {
                                HandleResult<string> lResult = this.mDBAgent.createUpdate(false);
                                if (lResult.mResult == EMHandleResult.done)
                                {
                                    this.mDBAgent.addSqlString(lResult.mValue, isSubmit);
                                    lUpdate = true;
                                    isSubmit = false;
                                    iCount++;
                                    lChangedState = lChangedState | System.Data.DataRowState.Modified;
                                }
                                else
                                {
                                    continue;
                                }
                            }
                            mDBAgent.clearElement();
                            HandleResult<string> lResult3 = this.createParameterFromDataForParentClass(lItem, false, pSubsetName);
                            this.addKeyCondition(lItem);
                            if (lResult3.mResult == EMHandleResult.success)
                            {
                                HandleResult<string> lResult2 = this.mDBAgent.createUpdate(true);
                                if (lResult2.mResult == EMHandleResult.done)
                                {
                                    this.mDBAgent.addSqlString(lResult2.mValue, isSubmit);
                                    lUpdate = true;
                                    isSubmit = false;
                                    iCount++;
                                    lChangedState = lChangedState | System.Data.DataRowState.Modified;
                                }
                                else
                                {
                                    continue;
                                }
                            }
                        }
                        else
                        {
                            // The key condition is added before the SET parameters. If no field
                            // changed, createParameterFromData is not a success and the entity
                            // adds no statement.
                            this.addKeyCondition(lItem);
                            if (createParameterFromData(lItem, false, pSubsetName).mResult == EMHandleResult.success)
                            {
                                HandleResult<string> lResult = this.mDBAgent.createUpdate(false);
                                if (lResult.mResult == EMHandleResult.done)
                                {
                                    this.mDBAgent.addSqlString(lResult.mValue, isSubmit);
                                    lUpdate = true;
                                    isSubmit = false;
                                    iCount++;
                                    lChangedState = lChangedState | System.Data.DataRowState.Modified;
                                }
                                else
                                {
                                    continue;
                                }
                            }
                        }
                        break;
                }
                // Counted statements are checked after each entity. This is the only place
                // isSubmit turns true.
                if (iCount > 1000)
                {
                    isSubmit = true;
                    iCount = 0;
                }
            }
            if (lUpdate)
            {
                if (this.mDebugMode)
                {
                    // In debug mode the reported count is the counter since the last reset, not
                    // the total. Example: 1500 statements give 499 because of the reset at 1001.
                    this.mDBAgent.affectedRecord = iCount;
                }
                else
                {
                        try
                        {
                            this.mDBAgent.executeSqlString(true,disableTran);
                            // The caller's list is changed in place: entities marked Deleted are
                            // removed, and every remaining entity, including ones skipped above,
                            // has its state committed.
                            pEntitys.RemoveAll(this.deleteConfirm);
                            pEntitys.ForEach(this.commitStateChanged);
                        }
                        catch (Exception e)
                        {
                            // An execution error becomes a fail result carrying only the message.
                            // Entity states are left for the calling wrapper to roll back.
                            return SuccessFailResult<int>.createFailResult(e.Message);
                        }
                }
            }
            // The event carries the OR of every state actually added to the batch, and it fires
            // even when nothing was executed.
            if (pRaiseEvent)
            {
                if (eAutoDataChanged != null)
                {
                    eAutoDataChanged(this, new DADataAutoChangedEventArgs(lChangedState));
                }
            }
            return SuccessFailResult<int>.createSuccessResult(this.mDBAgent.affectedRecord);
        }

        /// <summary>
        /// Predicate for RemoveAll that picks entities marked Deleted. A null entry throws.
        /// </summary>
        private bool deleteConfirm(T pData)
        {
            if (pData == null)
            {
                throw new DBProxyException("本方法只支持从EntityBase继承的实体类");
            }
            if (pData.mRowState == DataRowState.Deleted)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The key's existence is queried first and the entity is marked for update or insert
        /// accordingly. The insert key check is then skipped because it was just done.
        /// </summary>
        public SuccessFailResult<int> autoUpdateOrInsert(T pData)
        {
            if (this.mFunctions.existByKey(pData))
            {
                pData.setUpdate(true);
            }
            else
            {
                pData.setInsert(true);
            }
            return this.submitInternal(pData,true,string.Empty, true);
        }

        /// <summary>
        /// 回滚数据的DataRowState
        /// </summary>
        /// <param name="pData"></param>
        private void rollbackStateChanged(T pData)
        {
            pData.rollbackChanged ();
        }

        /// <summary>
        /// 提交数据的DataRowState
        /// </summary>
        /// <param name="pData"></param>
        private void commitStateChanged(T pData)
        {
            // mUseOriginalValue is passed on, so the entity can refresh its original copy on
            // commit.
            pData.commitChanged(this.mUseOriginalValue);
        }

        #endregion DAO操作
         
        #region 模型辅助操作

        /// <summary>
        /// 生产Select字段
        /// </summary>
        internal void addSelecFromData()
        {
            // Only writable DBField properties are selected, since loaded values are set back into
            // them. A DBOrder attribute also adds an ordering entry. For a joined type, fields
            // declared on the direct base class are prefixed with the second table name.
            Type lType = typeof(T);
            PropertyInfo[] lProps = lType.GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return;
            }
            this.mDBAgent.clearSelect();
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBFieldAttribute), true) && item.CanWrite)
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        if (item.IsDefined(typeof(DBOrderAttribute), true))
                        {
                            DBOrderAttribute lOrderAttr = Attribute.GetCustomAttribute(item, typeof(DBOrderAttribute)) as DBOrderAttribute;
                            this.mDBAgent.addOrderInternal(lFieldName, lOrderAttr.mASC, lOrderAttr.mIndex);
                        }
                        if (this.mDBAgent.mJoinParent && item.DeclaringType==lType.BaseType)
                        {
                            this.mDBAgent.addSelect(this.mDBAgent.mySecondObjectName + "." + lFieldName);
                        }
                        else
                        {
                            this.mDBAgent.addSelect(lFieldName);
                        }
                    }
                }

            }
        }

        /// <summary>
        /// 生产Select字段
        /// </summary>
        /// <param name="pSubsetName"></param>
        internal void addSelectFromData(string pSubsetName)
        {
            // An empty subset name falls back to selecting all fields. Otherwise a field is
            // selected when one of its DBReadSubset attributes names the subset exactly
            // (case-sensitive). Ordering is added for any property carrying a DBReadSubset
            // attribute, even when it names another subset.
            if (string.IsNullOrEmpty(pSubsetName))
            {
                this.addSelecFromData();
                return;
            }
            Type lType = typeof(T);
            PropertyInfo[] lProps = lType.GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return;
            }
            this.mDBAgent.clearSelect();
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBReadSubsetAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true) && item.CanWrite)
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        if (item.IsDefined(typeof(DBOrderAttribute), true))
                        {
                            DBOrderAttribute lOrderAttr = Attribute.GetCustomAttribute(item, typeof(DBOrderAttribute)) as DBOrderAttribute;
                            this.mDBAgent.addOrderInternal(lFieldName, lOrderAttr.mASC, lOrderAttr.mIndex);
                        }
                        foreach (Attribute lAttri in Attribute.GetCustomAttributes(item, typeof(DBReadSubsetAttribute)))
                        {
                            DBReadSubsetAttribute log = lAttri as DBReadSubsetAttribute;
                            if (log.mSubsetName == pSubsetName)
                            {
                                if (this.mDBAgent.mJoinParent && item.DeclaringType == lType.BaseType)
                                {
                                    this.mDBAgent.addSelect(this.mDBAgent.mySecondObjectName + "." + lFieldName);
                                }
                                else
                                {
                                    this.mDBAgent.addSelect(lFieldName);
                                }
                                break;
                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// 增加Key条件，数据中带有DBKey的字段，DBKEY数据必须是基本数据类型，否则将报错
        /// </summary>
        /// <param name="pData"></param>
        internal void addKeyCondition(T pData)
        {
            // Adds one equality condition per readable DBKey property, so a composite key yields
            // several conditions.
            PropertyInfo[] lProp = typeof(T).GetProperties();
            if (lProp == null || lProp.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProp)
            {
                if (item.CanRead && item.IsDefined(typeof(DBKeyAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        this.mDBAgent.addCondition2(lFieldName, CompareType.Equal, item.GetValue(pData, null), lAttr.mInfo);
                    }
                }
            }
        }

        /// <summary>
        /// 增加Unique条件，数据中带有DBUnique的字段
        /// </summary>
        /// <param name="pData"></param>
        internal void addUniqueCondition(T pData, string pUniqueName = "")
        {
            // Unique groups are matched by name without regard to case, and the default empty name
            // picks fields whose attribute name is empty. Each property may carry only one
            // DBUniqueAttribute, because GetCustomAttribute throws on several.
            PropertyInfo[] lProp = typeof(T).GetProperties();
            if (lProp == null || lProp.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProp)
            {
                if (item.CanRead && item.IsDefined(typeof(DBUniqueAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBUniqueAttribute lUAttr = Attribute.GetCustomAttribute(item,
                        typeof(DBUniqueAttribute)) as DBUniqueAttribute;
                    if (string.Compare(pUniqueName, lUAttr.mUniqueName, true) == 0)
                    {
                        DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                        if (lAttr != null)
                        {
                            string lFieldName = lAttr.mDBFiledName;
                            if (string.IsNullOrEmpty(lFieldName))
                            {
                                lFieldName = item.Name;
                            }
                            this.mDBAgent.addCondition2(lFieldName, CompareType.Equal, item.GetValue(pData, null), lAttr.mInfo);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 增加Unique查询字段，数据中带有DBUnique的字段
        /// </summary>
        internal void addUniqueSelect(string pUniqueName = "")
        {
            PropertyInfo[] lProp = typeof(T).GetProperties();
            if (lProp == null || lProp.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProp)
            {
                // Returns after the first matching field, so only one column is selected even for
                // a unique group spanning several properties.
                if (item.CanWrite && item.IsDefined(typeof(DBUniqueAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBUniqueAttribute lUAttr = Attribute.GetCustomAttribute(item,
                        typeof(DBUniqueAttribute)) as DBUniqueAttribute;
                    if (string.Compare(pUniqueName, lUAttr.mUniqueName, true) == 0)
                    {
                        DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                        if (lAttr != null)
                        {
                            string lFieldName = lAttr.mDBFiledName;
                            if (string.IsNullOrEmpty(lFieldName))
                            {
                                lFieldName = item.Name;
                            }
                            this.mDBAgent.addSelect(lFieldName);
                            return;
                        }
                    }
                }
            }
            return;
        }

        /// <summary>
        /// 增加Key查询字段，数据中带有DBKey的字段
        /// </summary>
        internal void addKeySelect()
        {
            PropertyInfo[] lProp = typeof(T).GetProperties();
            if (lProp == null || lProp.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProp)
            {
                // Only the first DBKey property is registered as the key select column.
                if (item.CanRead && item.IsDefined(typeof(DBKeyAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = this.getFieldName(item, lAttr);
                        this.mDBAgent.addKeySelect(lFieldName);
                        return;
                    }
                }
            }
            return;
        }

        /// <summary>
        /// 增加Key字段，数据中带有DBKey的字段
        /// </summary>
        internal void addKeyField()
        {
            // Registers every DBKey property as a key field. parseClassAttribute calls this after
            // setting up a join.
            PropertyInfo[] lProp = typeof(T).GetProperties();
            if (lProp == null || lProp.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProp)
            {
                if (item.CanRead && item.IsDefined(typeof(DBKeyAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = this.getFieldName(item, lAttr);
                        this.mDBAgent.addKeyField(lFieldName);
                    }
                }
            }
        }

        /// <summary>
        /// Builds the conditions used to find other rows holding the same unique values: unique
        /// fields must be equal and key fields must differ. Example: Code "A" with Id 5 gives Code
        /// = 'A' and Id &lt;&gt; 5. Unique group names are ignored here.
        /// </summary>
        internal void addUniqueExculdeKeyCondition(T pData)
        {
            PropertyInfo[] lProps = typeof(T).GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProps)
            {
                //Unique
                if (item.CanRead && item.IsDefined(typeof(DBUniqueAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        this.mDBAgent.addCondition2(lFieldName, CompareType.Equal, item.GetValue(pData, null), lAttr.mInfo);
                    }
                }
                //Key
                if (item.CanRead && item.IsDefined(typeof(DBKeyAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        this.mDBAgent.addCondition2(lFieldName, CompareType.NotEqual, item.GetValue(pData, null), lAttr.mInfo);
                    }
                }
            }
        }

        /// <summary>
        /// 设置查询条件，就类似SQL语法的WHERE
        /// </summary>
        /// <param name="pConditionName"></param>
        public void addDefindCondition(string pConditionName)
        {
            //先清除条件
            this.clearCondition();
            // Named conditions come from DBCondition attributes whose mConditionName equals
            // pConditionName (case-sensitive). For a joined type, every field is qualified with
            // its table name so column names common to both tables stay distinct.
            Type lType = typeof(T);
            PropertyInfo[] lProps = lType.GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return;
            }
            bool lFindC = false;
            foreach (PropertyInfo item in lProps)
            {
                if (item.CanRead && item.IsDefined(typeof(DBConditionAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    // Attribute.GetCustomAttributes with an attribute type returns an array of
                    // that type, so this cast succeeds.
                    DBConditionAttribute[] lAttrs = Attribute.GetCustomAttributes(item, typeof(DBConditionAttribute)) as DBConditionAttribute[];
                    if (lAttrs != null && lAttrs.Length != 0)
                    {
                        DBConditionAttribute lAttrFind = lAttrs.FirstOrDefault(p1 => p1.mConditionName.Equals(pConditionName));
                        if (lAttrFind != null)
                        {
                            DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                            if (lAttr != null)
                            {
                                string lFieldName = lAttr.mDBFiledName;
                                if (string.IsNullOrEmpty(lFieldName))
                                {
                                    lFieldName = item.Name;
                                }
                                if (this.mDBAgent.mJoinParent)
                                {
                                    if (item.DeclaringType == lType.BaseType)
                                    {
                                        lFieldName = this.mDBAgent.mySecondObjectName + "." + lFieldName;
                                    }
                                    else
                                    {
                                        lFieldName = this.mDBAgent.objectName + "." + lFieldName;
                                    }
                                }
                                CompareType lCT = lAttrFind.mCompareType;
                                // Range conditions take mCondition as the lower bound and
                                // mConditionFellow as the upper.
                                if (lCT == CompareType.Between || lCT == CompareType.NotBetween)
                                {
                                    this.mDBAgent.addBetweenCondition3(lFieldName,
                                             item.GetValue(this.mCondition, null),
                                            item.GetValue(this.mConditionFellow, null),
                                            LogicType.And, false);
                                    lFindC = true;
                                }
                                else if (string.IsNullOrEmpty(lAttrFind.mValue))
                                {
                                    this.mDBAgent.addCondition2(lFieldName, lAttrFind.mCompareType, item.GetValue(this.mCondition, null),
                                  lAttr.mInfo);
                                    lFindC = true;
                                }
                                else
                                {
                                    this.mDBAgent.addCondition2(lFieldName, lAttrFind.mCompareType, lAttrFind.mValue,
                                        lAttr.mInfo);
                                    lFindC = true;
                                }
                            }
                        }
                    }
                }
            }
            // Fallback when no named condition matched: pConditionName is treated as a property
            // name (case-sensitive) and compared for equality with mCondition. Example: "Name"
            // without a DBCondition of that name gives Name = mCondition.Name.
            if (lFindC == false)
            {
                PropertyInfo lProp = lType.GetProperty(pConditionName);
                if (lProp != null && lProp.CanRead && lProp.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(lProp, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = lProp.Name;
                        }
                        if (this.mDBAgent.mJoinParent)
                        {
                            if (lProp.DeclaringType == lType.BaseType)
                            {
                                lFieldName = this.mDBAgent.mySecondObjectName + "." + lFieldName;
                            }
                            else
                            {
                                lFieldName = this.mDBAgent.objectName + "." + lFieldName;
                            }
                        }
                        this.mDBAgent.addCondition2(lFieldName, CompareType.Equal, lProp.GetValue(this.mCondition, null), lAttr.mInfo);
                    }
                }
            }
        }

        /// <summary>
        /// 组合mParameters,如果未发现可用条件，将返回undo
        /// </summary>
        /// <param name="pData"></param>
        /// <param name="pInsert"></param>
        /// <returns></returns>
        internal HandleResult<string> createParameterFromData(T pData, bool pInsert,string pSubsetName="")
        {
            // The result turns to success when the agent holds any parameter after the loop, so
            // callers clear the agent first. Identity and read-only fields are never written. An
            // insert takes every other field, keys included, and DB-function fields add their
            // expression instead of a value.
            HandleResult<string> lResult=new HandleResult<string>(EMHandleResult.undo);
            PropertyInfo[] lProps = typeof(T).GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return lResult;
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBFieldAttribute), true) && item.CanRead)
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        if (lAttr.mAutoIdentity == false && lAttr.mReadonly == false)
                        {
                            if (pInsert)
                            {
                                if (lAttr.mIsDBFunction)
                                {
                                    this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression,item.PropertyType,lAttr,EMParameterType.DBFunction);
                                }
                                else 
                                {
                                    this.mDBAgent.addValueParamterWithInternal(
                                        lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                }
                            }
                            else
                            {
                                // An update leaves out keys and insert-only fields. With a subset
                                // name, only fields whose DBUpdateSubset name matches
                                // (case-insensitive) are kept.
                                if (!item.IsDefined(typeof(DBKeyAttribute), true) && !lAttr.mInsertonly)
                                {
                                    if (!string.IsNullOrEmpty(pSubsetName))
                                    {
                                        if (!item.IsDefined(typeof(DBUpdateSubsetAttribute), true))
                                        {
                                            continue;
                                        }
                                        DBUpdateSubsetAttribute lAttr1 = Attribute.GetCustomAttribute(item, typeof(DBUpdateSubsetAttribute)) as DBUpdateSubsetAttribute;
                                        if (lAttr1 == null ||
                                            string.Compare(pSubsetName, lAttr1.mSubsetUpdateName, true) != 0)
                                        {
                                            continue;
                                        }
                                    }
                                    if (lAttr.mIsDBFunction)
                                    {
                                        this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                                    }
                                    else
                                    {
                                        // When original values are tracked, unchanged fields are
                                        // left out. Example: a Name loaded as "a" and still "a" is
                                        // skipped, while null changed to "b" is written. Only this
                                        // builder honours mNotCheckOriginalValue.
                                        if (mUseOriginalValue && !lAttr.mNotCheckOriginalValue && pData._OriginalData != null)
                                        {
                                            object ldata = item.GetValue(pData, null);
                                            object lOriginalData = item.GetValue(pData._OriginalData, null);
                                            if (ldata == null && lOriginalData == null)
                                            {
                                                continue;
                                            }
                                            else if(ldata!=null && lOriginalData!=null)
                                            {
                                                if (ldata.Equals(lOriginalData))
                                                {
                                                    continue;
                                                }

                                                if (ldata == lOriginalData)
                                                {
                                                    continue;
                                                }
                                            }
                                            
                                        }
                                        this.mDBAgent.addValueParamterWithInternal(lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            if (this.mDBAgent.parameters != null && this.mDBAgent.parameters.Count > 0)
            {
                lResult.mResult = EMHandleResult.success;
            }
            return lResult;
        }

        /// <summary>
        /// 组合mParameters,如果未发现可用条件，将返回undo
        /// </summary>
        /// <param name="pData"></param>
        /// <param name="pInsert"></param> 
        /// <returns></returns>
        internal HandleResult<string> createParameterFromDataForSubClass(T pData, bool pInsert, string pSubsetName = "")
        {
            HandleResult<string> lResult=new HandleResult<string>(EMHandleResult.undo);
            Type lType = typeof(T);
            PropertyInfo[] lProps = lType.GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return lResult;
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBFieldAttribute), true) && item.CanRead)
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        if (lAttr.mAutoIdentity == false && lAttr.mReadonly == false)
                        {
                            if (pInsert)
                            {
                                // A subclass insert takes key fields wherever they are declared,
                                // plus every field not declared on the direct base class, so both
                                // tables receive the key. A field declared on a grandparent counts
                                // as a subclass field.
                                if (item.IsDefined(typeof(DBKeyAttribute), true) || item.DeclaringType!=lType.BaseType)
                                {
                                    if (lAttr.mIsDBFunction)
                                    {
                                        this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                                    }
                                    else
                                    {
                                        this.mDBAgent.addValueParamterWithInternal(
                                            lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                    }
                                }
                            }
                            else
                            {
                                //主表的key不能修改，否则会影响数据的插入
                                if (!item.IsDefined(typeof(DBKeyAttribute), true) && !lAttr.mInsertonly)
                                {
                                    if (!string.IsNullOrEmpty(pSubsetName))
                                    {
                                        if (!item.IsDefined(typeof(DBUpdateSubsetAttribute), true))
                                        {
                                            continue;
                                        }
                                        DBUpdateSubsetAttribute lAttr1 = Attribute.GetCustomAttribute(item, typeof(DBUpdateSubsetAttribute)) as DBUpdateSubsetAttribute;
                                        if (lAttr1 == null ||
                                            string.Compare(pSubsetName, lAttr1.mSubsetUpdateName, true) != 0)
                                        {
                                            continue;
                                        }
                                    }

                                    // A subclass update writes only fields not declared on the
                                    // direct base class. Those are left to the parent-class
                                    // builder.
                                    if (item.DeclaringType != lType.BaseType)
                                    {
                                        if (lAttr.mIsDBFunction)
                                        {
                                            this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                                        }
                                        else
                                        {
                                            if (mUseOriginalValue && pData._OriginalData != null)
                                            {
                                                object ldata = item.GetValue(pData, null);
                                                object lOriginalData = item.GetValue(pData._OriginalData, null);
                                                if (ldata == null && lOriginalData == null)
                                                {
                                                    continue;
                                                }
                                                else if(ldata!=null &&lOriginalData!=null)
                                                {
                                                    if (ldata.Equals(lOriginalData))
                                                    {
                                                        continue;
                                                    }

                                                    if (ldata == lOriginalData)
                                                    {
                                                        continue;
                                                    }
                                                }
                                               
                                            }
                                            this.mDBAgent.addValueParamterWithInternal(lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            if (this.mDBAgent.parameters != null && this.mDBAgent.parameters.Count > 0)
            {
                lResult.mResult = EMHandleResult.success;
            }
            return lResult;
        }

        /// <summary>
        /// 组合mParameters,只要能加入数据的都加(只有ParentClass是父类的字段才会加入）
        /// </summary>
        /// <param name="pData"></param>
        /// <param name="pInsert"></param>
        /// <returns></returns>
        internal HandleResult<string> createParameterFromDataForParentClass(T pData, bool pInsert, string pSubsetName = "")
        {
            HandleResult<string> lResult = new HandleResult<string>(EMHandleResult.undo);
            Type lType = typeof(T);
            PropertyInfo[] lProps = lType.GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return lResult;
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBFieldAttribute), true) && item.CanRead)
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        if (lAttr.mAutoIdentity == false && lAttr.mReadonly == false)
                        {
                            // Only fields declared on the direct base class go to the parent
                            // table. On insert, the key is included only if the base class
                            // declares it.
                            if (item.DeclaringType == lType.BaseType)
                            {
                                if (pInsert)
                                {
                                    if (lAttr.mIsDBFunction)
                                    {
                                        this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                                    }
                                    else
                                    {
                                        this.mDBAgent.addValueParamterWithInternal(
                                            lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                    }
                                }
                                else
                                {
                                    if (!item.IsDefined(typeof(DBKeyAttribute), true) && !lAttr.mInsertonly)
                                    {
                                        if (!string.IsNullOrEmpty(pSubsetName))
                                        {
                                            if (!item.IsDefined(typeof(DBUpdateSubsetAttribute), true))
                                            {
                                                continue;
                                            }
                                            DBUpdateSubsetAttribute lAttr1 = Attribute.GetCustomAttribute(item, typeof(DBUpdateSubsetAttribute)) as DBUpdateSubsetAttribute;
                                            if (lAttr1 == null ||
                                                string.Compare(pSubsetName, lAttr1.mSubsetUpdateName, true) != 0)
                                            {
                                                continue;
                                            }
                                        }
                                        if (lAttr.mIsDBFunction)
                                        {
                                            this.mDBAgent.addValueParamterWithInternal(lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                                        }
                                        else
                                        {
                                            if (mUseOriginalValue && pData._OriginalData != null)
                                            {
                                                object ldata = item.GetValue(pData, null);
                                                object lOriginalData = item.GetValue(pData._OriginalData, null);
                                                if (ldata == null && lOriginalData == null)
                                                {
                                                    continue;
                                                }
                                                else if(ldata!=null && lOriginalData!=null)
                                                {
                                                    if (ldata.Equals(lOriginalData))
                                                    {
                                                        continue;
                                                    }

                                                    if (ldata == lOriginalData)
                                                    {
                                                        continue;
                                                    }
                                                }
                                            }
                                            this.mDBAgent.addValueParamterWithInternal(lFieldName, item.GetValue(pData, null), item.PropertyType, lAttr);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            if (this.mDBAgent.parameters != null && this.mDBAgent.parameters.Count > 0)
            {
                lResult.mResult = EMHandleResult.success;
            }
            return lResult;
        }

        /// <summary>
        /// 创建可更新的mParameters
        /// </summary>
        /// <param name="pMultiUpdateName"></param>
        /// <returns></returns>
        internal void createMultiUpdateParameter(string pMultiUpdateName)
        {
            // Values are read from _DefaultData rather than from an entity, so the default row
            // must exist before this call; the field is read directly, not through the lazy
            // getter. An empty name picks every DBUpdateMulti field, otherwise names match without
            // regard to case.
            PropertyInfo[] lProps = typeof(T).GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                return;
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.CanRead && item.IsDefined(typeof(DBFieldAttribute), true) && item.IsDefined(typeof(DBUpdateMultiAttribute), true) && !item.IsDefined(typeof(DBKeyAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    DBUpdateMultiAttribute lAttr1 = Attribute.GetCustomAttribute(item, typeof(DBUpdateMultiAttribute)) as DBUpdateMultiAttribute;
                    if (lAttr != null && lAttr.mAutoIdentity == false && lAttr.mInsertonly == false && lAttr.mReadonly == false && lAttr1 != null)
                    {
                        if (string.IsNullOrEmpty(pMultiUpdateName) || string.Equals(lAttr1.mMultiUpdateName, pMultiUpdateName,
                            StringComparison.OrdinalIgnoreCase))
                        {
                            string lFieldName = lAttr.mDBFiledName;
                            if (string.IsNullOrEmpty(lFieldName))
                            {
                                lFieldName = item.Name;
                            }
                            if (lAttr.mIsDBFunction)
                            {
                                this.mDBAgent.addValueParamterWithInternal(
                                     lFieldName, lAttr.mDBFunctionExpression, item.PropertyType, lAttr, EMParameterType.DBFunction);
                            }
                            else
                            {
                                this.mDBAgent.addValueParamterWithInternal(
                                    lFieldName, item.GetValue(this._DefaultData, null), item.PropertyType, lAttr);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 从reader中得到数据
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="row"></param>
        /// <returns></returns>
        internal T loadFromReader(IDataReader reader, int row)
        {
            // Two passes. The first DBDataCreator property's column value, if not DBNull, is
            // handed to getEmptyData so an override can build a different row. Then every DBField
            // column is copied in. Each DBField property needs a matching reader column, because
            // GetOrdinal is called for each one.
            T lData = this.getEmptyData();
            if (this.mUseOriginalValue)
            {
                lData._OriginalData = this.getEmptyData();
            }
            PropertyInfo[] lProps = typeof(T).GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                throw new Exception("数据类型不对,无法从数据库读取值");
            }
            object lDataCreator = null;
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBDataCreatorAttribute), true) &&
                     item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr == null)
                    {
                        break;
                    }
                    string lFieldName = getFieldName(item,lAttr);
                    if (reader.IsDBNull(reader.GetOrdinal(lFieldName)))
                    {
                        break;
                    }
                    lDataCreator = reader.GetValue(reader.GetOrdinal(lFieldName));
                    break;

                }
            }
            if (lDataCreator != null)
            {
                lData = this.getEmptyData(lDataCreator);
                if (this.mUseOriginalValue)
                {
                    lData._OriginalData = this.getEmptyData(lDataCreator);
                }
                // Properties are read again from typeof(T), so properties that exist only on a
                // subtype returned by the creator are not filled.
                lProps = typeof(T).GetProperties();
                if (lProps == null || lProps.Length == 0)
                {
                    throw new Exception("数据类型不对,无法从数据库读取值");
                }
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        // DBNull columns are skipped, leaving the property at its default.
                        if (!reader.IsDBNull(reader.GetOrdinal(lFieldName)))
                        {
                            this.setValueInternal(lData, item, reader, lFieldName);
                        }
                    }
                }
            }
            lData.mRowIndex = row;
            // A freshly loaded row is Unchanged and remembers its reader position, and its
            // original copy matches.
            lData.mRowState = DataRowState.Unchanged;
            if (mUseOriginalValue)
            {
                lData._OriginalData.mRowIndex = row;
                lData._OriginalData.mRowState = DataRowState.Unchanged;
            }
            return lData;
        }

        private void setValueInternal(T pData, PropertyInfo p, IDataReader reader,string pFieldName)
        {
            object lValue = reader.GetValue(reader.GetOrdinal(pFieldName));
            // Numeric columns are converted to the property's type because the provider type may
            // differ. Example: a decimal 12.5 read into a double property becomes 12.5. Other
            // types are assigned as read and must match exactly, so an int column feeding a long
            // property makes SetValue throw.
            if (p.PropertyType == typeof(Double) ||
                p.PropertyType == typeof(Nullable<double>))
            {
                lValue = Convert.ToDouble(lValue);
            }
            else if (p.PropertyType == typeof(float) ||
                p.PropertyType == typeof(Nullable<float>))
            {
                lValue = Convert.ToSingle(lValue);
            }
            else if (p.PropertyType == typeof(char) ||
                p.PropertyType == typeof(Nullable<char>))
            {
                lValue = Convert.ToChar(lValue);
            }
            else if (p.PropertyType == typeof(decimal) ||
                p.PropertyType == typeof(Nullable<decimal>))
            {
                lValue = Convert.ToDecimal(lValue);
            }
            else if (p.PropertyType == typeof(Int16) ||
                p.PropertyType == typeof(Nullable<Int16>))
            {
                lValue = Convert.ToInt16(lValue);
            }
            else if (p.PropertyType == typeof(Int32) ||
                p.PropertyType == typeof(Nullable<Int32>))
            {
                lValue = Convert.ToInt32(lValue);
            }
            else if (p.PropertyType == typeof(UInt16) ||
                p.PropertyType == typeof(Nullable<UInt16>))
            {
                lValue = Convert.ToUInt16(lValue);
            }
            else if (p.PropertyType == typeof(UInt32) ||
                p.PropertyType == typeof(Nullable<UInt32>))
            {
                lValue = Convert.ToUInt32(lValue);
            }
            else if (p.PropertyType == typeof(byte) ||
                p.PropertyType == typeof(Nullable<byte>))
            {
                lValue = Convert.ToByte(lValue);
            }
            p.SetValue(pData,lValue,null);
            // The same value goes into the original copy so later updates compare against what was
            // loaded.
            if (this.mUseOriginalValue)
            {
                p.SetValue(pData._OriginalData, lValue, null);
            }
        }

        /// <summary>
        /// An empty column name in the attribute falls back to the property name. Example:
        /// [DBField] on UserName maps to column "UserName".
        /// </summary>
        private string getFieldName(PropertyInfo pPropertyInfo, DBFieldAttribute pAttr)
        {
            string lFieldName = pAttr.mDBFiledName;
            if (string.IsNullOrEmpty(lFieldName))
            {
                lFieldName = pPropertyInfo.Name;
            }
            return lFieldName;
        }

        /// <summary>
        /// 从reader中得到数据
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="row"></param>
        /// <returns></returns>
        internal T loadFromReader(IDataReader reader, int row, string pSubsetName)
        {
            // Subset loading copies only fields whose DBReadSubset name matches exactly, and it
            // skips the DBDataCreator step.
            if (string.IsNullOrEmpty(pSubsetName))
            {
                return this.loadFromReader(reader, row);
            }
            T lData = this.getEmptyData();
            if (this.mUseOriginalValue)
            {
                lData._OriginalData = this.getEmptyData();
            }
            PropertyInfo[] lProps = typeof(T).GetProperties();
            if (lProps == null || lProps.Length == 0)
            {
                throw new Exception("数据类型不对,无法从数据库读取值");
            }
            foreach (PropertyInfo item in lProps)
            {
                if (item.IsDefined(typeof(DBReadSubsetAttribute), true) && item.IsDefined(typeof(DBFieldAttribute), true))
                {
                    DBFieldAttribute lAttr = Attribute.GetCustomAttribute(item, typeof(DBFieldAttribute)) as DBFieldAttribute;
                    if (lAttr != null)
                    {
                        string lFieldName = lAttr.mDBFiledName;
                        if (string.IsNullOrEmpty(lFieldName))
                        {
                            lFieldName = item.Name;
                        }
                        foreach (Attribute lAttri in Attribute.GetCustomAttributes(item, typeof(DBReadSubsetAttribute)))
                        {
                            DBReadSubsetAttribute log = lAttri as DBReadSubsetAttribute;
                            if (log.mSubsetName == pSubsetName)
                            {
                                if (reader.IsDBNull(reader.GetOrdinal(lFieldName)))
                                {

                                }
                                else
                                {
                                    this.setValueInternal(lData, item, reader, lFieldName);
                                }
                                break;
                            }
                        }
                    }
                }
            }
            lData.mRowIndex = row;
            lData.mRowState = DataRowState.Unchanged;
            if (this.mUseOriginalValue)
            {
                lData._OriginalData.mRowIndex = row;
                lData._OriginalData.mRowState = DataRowState.Unchanged;
            }
            return lData;
        }

        #endregion 模型辅助操作
         
        #region 附属操作
        /// <summary>
        /// 创建一个与本类相同的数据结构
        /// </summary>
        /// <returns></returns>
        public virtual T getEmptyData(object pCreaterType=null)
        {
            // The default ignores pCreaterType. Overrides can use it to build the right row for a
            // creator value from the reader.
            return new T();
        }

        protected DBArmorFunction<T> getArmorFunctionObject(SupportDb pDbType)
        {
            // Access and generic OLE DB share one implementation. SQL Server and any other value
            // use the SQL Server one.
            switch (pDbType)
            {
                case SupportDb.oleDb:
                    return new OleDBArmorFunction<T>(this);
                case SupportDb.sqlServer:
                    return new SqlDBArmorFunction<T>(this);
                case SupportDb.access:
                    return new OleDBArmorFunction<T>(this);
            }
            return new SqlDBArmorFunction<T>(this);
        }

        protected DBArmorStatistics<T> getDBArmorStatistics(SupportDb pDbType)
        {
            // SQL Server statistics are used whatever the database type.
            return new SqlDBArmorStatistics<T>(this);
        }

        public YesNoResult tableExist()
        {
            // Checks the table currently mapped through mTableName.
            return tableExist(this.mTableName);
        }

        public YesNoResult tableExist(string pTableName)
        {
           return mDBAgent.tableExist(pTableName);
        }
        #endregion 附属操作
    }
}
