/*
 * Turns field values, conditions, selected columns and orders collected on an agent into SQL text
 * and runs it over a connection held by a ConnectionManager. Each value becomes a numbered
 * parameter that waits in a pending list until the statement using it is queued with addSqlString
 * or read with executeReader. Queued statements gather into batches, which execute runs in order.
 * execute joins a transaction already open on the manager, or begins and commits one of its own,
 * or opens and closes the connection around the run; it empties the queues however it ends.
 * SqlAgent adds whole-table helpers, and DBAgentFactory picks it for SQL Server.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using Mana.DBProxy.Common;
using Mana.DBProxy.DBArmor;
using Mana.ShareModuleV201;

namespace Mana.DBProxy
{
    /// <summary>
    /// 一个插入或修改的字段及其值。
    /// </summary>
    public class DBFieldValue
    {
        public string mFieldName;
        public object mValue;
        /// <summary>
        /// Read only when mValue is null: a null whose type is byte[] is bound as DbType.Binary
        /// (see addParameter).
        /// </summary>
        public Type mType;
        public DBFieldAttribute mAttr;
        /// <summary>
        /// DBFunction writes the text of mValue into the SQL as it stands, without a parameter;
        /// Value binds it.
        /// </summary>
        public EMParameterType mParameterType;
    }

    /// <summary>
    /// Builds SQL from fields, conditions and orders and runs it through a ConnectionManager. Every
    /// value reaches the server as a parameter; queued statements run together, in batches under
    /// the server's parameter limit.
    /// </summary>
    public class DBAgent : IDisposable
    {
        /// <summary>
        /// One WHERE term. mValue2 and mNot are read only for Between. mLogic joins the term to the
        /// one before it and is ignored on the first term, which gets WHERE instead.
        /// </summary>
        private class Condition
        {
            public string mField;
            public CompareType mCompareType;
            public object mValue;
            public object mValue2;
            public LogicType mLogic = LogicType.And;
            public bool mNot;
        }

        /// <summary>
        /// One ORDER BY entry. createSelect sorts the entries by mIndex and keeps the first one per
        /// field name, ignoring case. mInternal marks entries that clearSelect drops, while the
        /// caller's entries stay.
        /// </summary>
        private class Order
        {
            public string mField;
            public bool mASC;
            public int mIndex;
            public bool mInternal;
        }

        /// <summary>
        /// Chooses the parameter class in createParameter; every createConnectionManager overload
        /// that succeeds overwrites it.
        /// </summary>
        protected SupportDb _DbType;
        /// <summary>
        /// True only when the agent built the connection from a connection string; Dispose then
        /// disposes that connection as well.
        /// </summary>
        private bool _OwnConnection;
        private readonly List<string> _Select = new List<string>();
        private readonly List<string> _KeyFields = new List<string>();
        private readonly List<Order> _Orders = new List<Order>();
        private readonly List<Condition> _Conditions = new List<Condition>();
        /// <summary>
        /// Parameters created since the last statement was queued or read. addSqlString moves them
        /// into the open batch and executeReader hands them to its command, so SQL text must be
        /// queued right after the create call that built its parameters.
        /// </summary>
        private readonly List<DbParameter> _PendingParameters = new List<DbParameter>();
        /// <summary>
        /// Parameters of the open batch, whose statement text builds up in _Batch.
        /// </summary>
        private readonly List<DbParameter> _BatchParameters = new List<DbParameter>();
        private readonly StringBuilder _Batch = new StringBuilder();
        /// <summary>
        /// Sealed batches, each a text with its own parameter list; runBatch runs them in order.
        /// </summary>
        private readonly List<KeyValuePair<string, List<DbParameter>>> _Batches = new List<KeyValuePair<string, List<DbParameter>>>();
        /// <summary>
        /// Only ever incremented, so no two parameters this agent creates share a name, whichever
        /// batch they land in.
        /// </summary>
        private int _ParameterIndex;

        public ConnectionManager mConnectionManager;
        /// <summary>
        /// Columns and values for the next INSERT or UPDATE, in the order they were added;
        /// clearElement empties it.
        /// </summary>
        public List<DBFieldValue> parameters = new List<DBFieldValue>();
        /// <summary>
        /// Zero or less leaves the provider's default timeout.
        /// </summary>
        public int mCommandTimeout;
        /// <summary>
        /// Greater than zero adds TOP (pageSize) to createSelect and SqlAgent.select; zero reads
        /// every row.
        /// </summary>
        public int pageSize;
        public string objectName;
        /// <summary>
        /// Parent table of a join, and also the table that second-table inserts, updates and
        /// deletes write to.
        /// </summary>
        public string mySecondObjectName;
        /// <summary>
        /// When true, createSelect joins mySecondObjectName on the key fields and fieldName
        /// qualifies unqualified columns.
        /// </summary>
        public bool mJoinParent;
        /// <summary>
        /// Parent column that every key field is matched against; null or empty matches each key
        /// against the parent column of the same name.
        /// </summary>
        public string mJoinTarget;
        /// <summary>
        /// The columns that a joined entity's parent table holds.
        /// </summary>
        public ICollection<string> mParentFields = new string[0];
        /// <summary>
        /// What the last execute returned: rows affected, or the new identity for
        /// executeInsertIdentity.
        /// </summary>
        public int affectedRecord { get; set; }

        public DBAgent(SupportDb pDbType)
        {
            _DbType = pDbType;
        }

        #region 连接与事务
        /// <summary>
        /// Setting it builds a new manager for the current database type, and that manager owns its
        /// connection. The getter stays null until some manager exists.
        /// </summary>
        public string connectionString
        {
            get { return mConnectionManager == null ? null : mConnectionManager.mConnectionString; }
            set { createConnectionManager(_DbType, value); }
        }

        public DbConnection connection
        {
            get { return mConnectionManager == null ? null : mConnectionManager.mConnection; }
        }

        public DbTransaction dbTran
        {
            get { return mConnectionManager == null ? null : mConnectionManager.mTransaction; }
        }

        public SuccessFailResult createConnectionManager(SupportDb pDbType, string pConnectionString)
        {
            _DbType = pDbType;
            _OwnConnection = true;
            mConnectionManager = new ConnectionManager(pDbType, pConnectionString);
            return SuccessFailResult.mSuccessResult;
        }

        /// <summary>
        /// The agent borrows pConnection: with _OwnConnection false, Dispose does not dispose it
        /// directly.
        /// </summary>
        public SuccessFailResult createConnectionManager(SupportDb pDbType, DbConnection pConnection)
        {
            if (pConnection == null)
            {
                return SuccessFailResult.createFailResult("DBProxy需要数据库连接");
            }
            _DbType = pDbType;
            _OwnConnection = false;
            mConnectionManager = new ConnectionManager(pDbType, pConnection);
            return SuccessFailResult.mSuccessResult;
        }

        /// <summary>
        /// Refused when there is no transaction or it has no connection; the agent does not own
        /// that connection.
        /// </summary>
        public SuccessFailResult createConnectionManager(SupportDb pDbType, DbTransaction pTransaction)
        {
            if (pTransaction == null || pTransaction.Connection == null)
            {
                return SuccessFailResult.createFailResult("DBProxy需要有效的数据库事务");
            }
            _DbType = pDbType;
            _OwnConnection = false;
            mConnectionManager = new ConnectionManager(pDbType, pTransaction);
            return SuccessFailResult.mSuccessResult;
        }

        /// <summary>
        /// Every operation that needs the manager goes through here. With no manager created, it
        /// fails with a DBProxyException instead of a null reference.
        /// </summary>
        private ConnectionManager manager
        {
            get
            {
                if (mConnectionManager == null)
                {
                    throw new DBProxyException("DBProxy需要数据库连接");
                }
                return mConnectionManager;
            }
        }

        /// <summary>
        /// Turns a failed result from the manager into a DBProxyException.
        /// </summary>
        public void openConnection()
        {
            SuccessFailResult lResult = manager.openConnection();
            if (lResult.mResult == EMSuccessFail.fail)
            {
                throw new DBProxyException(lResult.mInfo);
            }
        }

        public void closeConnection()
        {
            manager.closeConnection();
        }

        public void beginTransaction()
        {
            manager.beginTransaction();
        }

        public void commitTransaction(bool pCloseConnection)
        {
            manager.commitTransaction(pCloseConnection);
        }

        public void rollbackTransaction(bool pCloseConnection)
        {
            manager.rollbackTransaction(pCloseConnection);
        }
        #endregion

        #region 元素
        /// <summary>
        /// Only stores the join settings; createSelect and fieldName read them when SQL is built.
        /// </summary>
        public void setJoin(bool pJoinParent, string pSecondObjectName, string pJoinTarget)
        {
            mJoinParent = pJoinParent;
            mySecondObjectName = pSecondObjectName;
            mJoinTarget = pJoinTarget;
        }

        /// <summary>
        /// 清除字段值及条件，准备下一条语句。
        /// </summary>
        public void clearElement()
        {
            parameters.Clear();
            _Conditions.Clear();
            _PendingParameters.Clear();
        }

        public void clearCondition()
        {
            _Conditions.Clear();
        }

        /// <summary>
        /// 清除查询字段及来自DBOrder的排序；调用者加的排序保留到查询之后。
        /// </summary>
        public void clearSelect()
        {
            _Select.Clear();
            _Orders.RemoveAll(p => p.mInternal);
        }

        /// <summary>
        /// Repeats are ignored. The comparison is case-sensitive, so "Id" and "ID" are both kept.
        /// </summary>
        public void addSelect(string pField)
        {
            if (!_Select.Contains(pField))
            {
                _Select.Add(pField);
            }
        }

        /// <summary>
        /// Same as addSelect; the field is not added to the join keys.
        /// </summary>
        public void addKeySelect(string pField)
        {
            addSelect(pField);
        }

        /// <summary>
        /// Only createSelect reads the key fields, to build the join's ON clause. clearElement and
        /// clearQuery leave them in place.
        /// </summary>
        public void addKeyField(string pField)
        {
            if (!_KeyFields.Contains(pField))
            {
                _KeyFields.Add(pField);
            }
        }

        /// <summary>
        /// The index int.MaxValue puts caller orders after internal ones. An internal order on the
        /// same field keeps its direction, because createSelect keeps the lowest index. Example:
        /// internal (Name, ASC, 1) plus caller (name, DESC) give ORDER BY [Name] ASC.
        /// </summary>
        public void addOrder(string pField, bool pASC)
        {
            _Orders.Add(new Order { mField = pField, mASC = pASC, mIndex = int.MaxValue });
        }

        public void addOrderInternal(string pField, bool pASC, int pIndex)
        {
            _Orders.Add(new Order { mField = pField, mASC = pASC, mIndex = pIndex, mInternal = true });
        }

        /// <summary>
        /// Adds an AND term. createWhere later binds pValue as a parameter, or writes IS NULL / IS
        /// NOT NULL when the value is null or DBNull.
        /// </summary>
        public void addCondition2(string pField, CompareType pCompareType, object pValue, string pInfo)
        {
            _Conditions.Add(new Condition { mField = pField, mCompareType = pCompareType, mValue = pValue });
        }

        /// <summary>
        /// pNot gives NOT BETWEEN. Both bounds become parameters and are inclusive, as in SQL
        /// BETWEEN.
        /// </summary>
        public void addBetweenCondition3(string pField, object pValue1, object pValue2, LogicType pLogic, bool pNot)
        {
            _Conditions.Add(new Condition
            {
                mField = pField,
                mCompareType = CompareType.Between,
                mValue = pValue1,
                mValue2 = pValue2,
                mLogic = pLogic,
                mNot = pNot
            });
        }

        /// <summary>
        /// Only records the value. It is bound, or written as it stands for DBFunction, when
        /// createInsert or createUpdate runs.
        /// </summary>
        public void addValueParamterWithInternal(string pField, object pValue, Type pType, DBFieldAttribute pAttr,
            EMParameterType pParameterType = EMParameterType.Value)
        {
            parameters.Add(new DBFieldValue { mFieldName = pField, mValue = pValue, mType = pType, mAttr = pAttr, mParameterType = pParameterType });
        }
        #endregion

        #region SQL
        /// <summary>
        /// "sys.databases" gives "[sys].[databases]"; a part already in brackets is kept.
        /// </summary>
        public static string quoteName(string pName)
        {
            // Each dot-separated part is trimmed and wrapped, with any "]" doubled so it can't end
            // the name: "a]b" gives "[a]]b]". A dot always splits, so no single part can hold a
            // dot.
            return string.Join(".", pName.Split('.').Select(p =>
                p.StartsWith("[") && p.EndsWith("]") ? p : "[" + p.Trim().Replace("]", "]]") + "]"));
        }

        private string addParameter(object pValue, Type pType = null)
        {
            DbParameter lParameter = createParameter();
            lParameter.ParameterName = "@p" + _ParameterIndex++;
            lParameter.Value = pValue ?? DBNull.Value;
            if (pValue == null && pType == typeof(byte[]))
            {
                lParameter.DbType = DbType.Binary;
            }
            _PendingParameters.Add(lParameter);
            return lParameter.ParameterName;
        }

        /// <summary>
        /// SqlParameter for SQL Server and OleDbParameter for every other type; a subclass can
        /// override this.
        /// </summary>
        protected virtual DbParameter createParameter()
        {
            return _DbType == SupportDb.sqlServer
                ? (DbParameter)new System.Data.SqlClient.SqlParameter()
                : new System.Data.OleDb.OleDbParameter();
        }

        /// <summary>
        /// Qualifies only when pQualify and a join are both on and the field has no dot yet.
        /// Example: with objectName Sub, mySecondObjectName Base and mParentFields {Name}, Name
        /// gives [Base].[Name] and Id gives [Sub].[Id]. Update and delete pass false because they
        /// touch one table.
        /// </summary>
        private string fieldName(string pField, bool pQualify)
        {
            if (pQualify && mJoinParent && !pField.Contains("."))
            {
                pField = (mParentFields.Contains(pField) ? mySecondObjectName : objectName) + "." + pField;
            }
            return quoteName(pField);
        }

        /// <summary>
        /// Returns "" when there are no conditions, so the statement gets no WHERE. Binding happens
        /// here in term order, and each call adds fresh parameters to the pending list, so call it
        /// once per statement.
        /// </summary>
        private string createWhere(bool pQualify)
        {
            StringBuilder lWhere = new StringBuilder();
            foreach (Condition lItem in _Conditions)
            {
                // The first term opens with WHERE and each later one with its logic word, e.g. "
                // AND ".
                lWhere.Append(lWhere.Length == 0 ? " WHERE " : " " + lItem.mLogic.ToString().ToUpper() + " ");
                string lField = fieldName(lItem.mField, pQualify);
                switch (lItem.mCompareType)
                {
                    case CompareType.Between:
                        lWhere.Append(lField + (lItem.mNot ? " NOT BETWEEN " : " BETWEEN ") + addParameter(lItem.mValue) + " AND " + addParameter(lItem.mValue2));
                        break;
                    case CompareType.Equal:
                    case CompareType.NotEqual:
                        bool lEqual = lItem.mCompareType == CompareType.Equal;
                        // "= NULL" is never true in SQL, so a null value is written as IS NULL or
                        // IS NOT NULL with no parameter.
                        if (lItem.mValue == null || lItem.mValue is DBNull)
                        {
                            lWhere.Append(lField + (lEqual ? " IS NULL" : " IS NOT NULL"));
                        }
                        else
                        {
                            lWhere.Append(lField + (lEqual ? " = " : " <> ") + addParameter(lItem.mValue));
                        }
                        break;
                    case CompareType.ge:
                        lWhere.Append(lField + " >= " + addParameter(lItem.mValue));
                        break;
                    case CompareType.gt:
                        lWhere.Append(lField + " > " + addParameter(lItem.mValue));
                        break;
                }
            }
            return lWhere.ToString();
        }

        /// <summary>
        /// A DBFunction value goes into the SQL as its string, e.g. a server function call;
        /// anything else becomes a parameter.
        /// </summary>
        private string valueText(DBFieldValue pValue)
        {
            return pValue.mParameterType == EMParameterType.DBFunction
                ? Convert.ToString(pValue.mValue)
                : addParameter(pValue.mValue, pValue.mType);
        }

        private string tableName(bool pSecondTable)
        {
            return quoteName(pSecondTable ? mySecondObjectName : objectName);
        }

        public string createInsert(bool pSecondTable)
        {
            // Columns and values both walk parameters in the same order, so the nth column gets
            // the nth value.
            return string.Format("INSERT INTO {0} ({1}) VALUES ({2})", tableName(pSecondTable),
                string.Join(", ", parameters.Select(p => quoteName(p.mFieldName))),
                string.Join(", ", parameters.Select(valueText)));
        }

        public HandleResult<string> createUpdate(bool pSecondTable)
        {
            // undo when there is nothing to set, which lets the caller skip the statement. Column
            // names stay unqualified, and with no conditions the UPDATE has no WHERE.
            if (parameters.Count == 0)
            {
                return new HandleResult<string>(EMHandleResult.undo);
            }
            string lSet = string.Join(", ", parameters.Select(p => quoteName(p.mFieldName) + " = " + valueText(p)));
            return new HandleResult<string>(EMHandleResult.done,
                "UPDATE " + tableName(pSecondTable) + " SET " + lSet + createWhere(false));
        }

        public string createDelete()
        {
            return createDeleteFrom(false);
        }

        public string createDeleteSecondTable()
        {
            return createDeleteFrom(true);
        }

        private string createDeleteFrom(bool pSecondTable)
        {
            // Throws when there are no conditions, so these methods never build a DELETE for a
            // whole table.
            if (_Conditions.Count == 0)
            {
                throw new DBProxyException("删除语句需要条件");
            }
            return "DELETE FROM " + tableName(pSecondTable) + createWhere(false);
        }

        /// <summary>
        /// SELECT of the added fields (or a COUNT), with the join, the conditions, the orders and
        /// TOP pageSize.
        /// </summary>
        internal string createSelect(bool pCount = false)
        {
            // A count drops TOP and ORDER BY. With a join of Sub and Base, key Id and an empty
            // mJoinTarget, the clause is ON [Sub].[Id] = [Base].[Id]. With mJoinTarget BaseId it
            // is [Sub].[Id] = [Base].[BaseId], the same target for every key.
            StringBuilder lSql = new StringBuilder("SELECT ");
            if (pCount)
            {
                lSql.Append("COUNT(*)");
            }
            else
            {
                if (pageSize > 0)
                {
                    lSql.Append("TOP (" + pageSize + ") ");
                }
                lSql.Append(_Select.Count == 0 ? "*" : string.Join(", ", _Select.Select(p => fieldName(p, true))));
            }
            lSql.Append(" FROM " + quoteName(objectName));
            if (mJoinParent)
            {
                lSql.Append(" INNER JOIN " + quoteName(mySecondObjectName) + " ON ");
                lSql.Append(string.Join(" AND ", _KeyFields.Select(p => quoteName(objectName + "." + p) + " = "
                    + quoteName(mySecondObjectName + "." + (string.IsNullOrEmpty(mJoinTarget) ? p : mJoinTarget)))));
            }
            lSql.Append(createWhere(true));
            // Sorted by mIndex, then the first entry per field name, ignoring case, is kept. The
            // orders stay on the agent until clearQuery or clearSelect.
            List<Order> lOrders = _Orders.OrderBy(p => p.mIndex).GroupBy(p => p.mField.ToLower()).Select(p => p.First()).ToList();
            if (!pCount && lOrders.Count > 0)
            {
                lSql.Append(" ORDER BY " + string.Join(", ", lOrders.Select(p => fieldName(p.mField, true) + (p.mASC ? " ASC" : " DESC"))));
            }
            return lSql.ToString();
        }

        /// <summary>
        /// After a query: the caller's conditions and orders have been used.
        /// </summary>
        internal void clearQuery()
        {
            // Unlike clearSelect, it also removes the caller's orders; key fields and join
            // settings remain.
            clearElement();
            _Select.Clear();
            _Orders.Clear();
        }
        #endregion

        #region 执行
        /// <summary>
        /// Queues a statement with the parameters built for it. With pSubmit, it starts a new
        /// batch; every batch runs when executeSqlString runs.
        /// </summary>
        public void addSqlString(string pSql, bool pSubmit)
        {
            // pSubmit first seals whatever the open batch holds, so pSql starts a batch of its
            // own.
            if (pSubmit)
            {
                closeBatch();
            }
            addSqlString(pSql);
        }

        /// <summary>
        /// A statement is never split. If the open batch holds 2000 parameters and the statement
        /// brings 120, the batch is sealed first (2120 &gt; 2098) and the statement opens the next
        /// one. Trailing semicolons are trimmed and exactly one is added, so queued statements stay
        /// separated.
        /// </summary>
        public void addSqlString(string pSql)
        {
            // SQL Server takes 2100 parameters in a request, the statement and its parameter
            // declarations among them.
            if (_BatchParameters.Count + _PendingParameters.Count > 2098)
            {
                closeBatch();
            }
            _Batch.AppendLine(pSql.TrimEnd().TrimEnd(';') + ";");
            _BatchParameters.AddRange(_PendingParameters);
            _PendingParameters.Clear();
        }

        protected DbCommand createCommand(string pSql, IEnumerable<DbParameter> pParameters)
        {
            // Each parameter object is added as it is. A SqlParameter can sit in only one
            // command's collection at a time.
            DbCommand lCommand = connection.CreateCommand();
            lCommand.CommandText = pSql;
            if (mCommandTimeout > 0)
            {
                lCommand.CommandTimeout = mCommandTimeout;
            }
            manager.bindTransaction(lCommand);
            foreach (DbParameter lParameter in pParameters)
            {
                lCommand.Parameters.Add(lParameter);
            }
            return lCommand;
        }

        private void closeBatch()
        {
            // Copies the parameters because _BatchParameters is cleared and reused for the next
            // batch; an empty batch is not recorded.
            if (_Batch.Length > 0)
            {
                _Batches.Add(new KeyValuePair<string, List<DbParameter>>(_Batch.ToString(), new List<DbParameter>(_BatchParameters)));
            }
            _Batch.Clear();
            _BatchParameters.Clear();
        }

        /// <summary>
        /// Runs the queued batches in order; pScalar counts the first value each one selects
        /// instead of its rows.
        /// </summary>
        private int runBatch(bool pScalar = false)
        {
            // closeBatch runs first, so the open batch runs too. A batch that selects nothing
            // gives a null scalar, which Convert.ToInt32 turns into 0, so such batches add nothing
            // to a scalar total.
            closeBatch();
            int lAffected = 0;
            foreach (KeyValuePair<string, List<DbParameter>> lBatch in _Batches)
            {
                using (DbCommand lCommand = createCommand(lBatch.Key, lBatch.Value))
                {
                    lAffected += pScalar ? Convert.ToInt32(lCommand.ExecuteScalar()) : lCommand.ExecuteNonQuery();
                }
            }
            _Batches.Clear();
            return lAffected;
        }

        /// <summary>
        /// Runs the queued statements. pUseTran runs them in a transaction of their own, committed
        /// here or rolled back on error, unless pDisableTran; ALTER DATABASE, DROP DATABASE and
        /// DBCC need pUseTran false. Inside a transaction already begun, they join it.
        /// </summary>
        public int executeSqlString(bool pUseTran, bool pDisableTran)
        {
            // pDisableTran only turns off a transaction of the agent's own; a transaction already
            // open is still joined.
            return execute(() => runBatch(), pUseTran && !pDisableTran);
        }

        public int executeSqlString(bool pUseTran)
        {
            return executeSqlString(pUseTran, false);
        }

        /// <summary>
        /// Runs the queued insert as executeSqlString does and returns the identity it created.
        /// </summary>
        public int executeInsertIdentity(bool pUseTran)
        {
            // SCOPE_IDENTITY reads the last identity created in the current scope, i.e. the batch
            // it runs in. It is therefore queued behind the insert rather than run on its own, and
            // runBatch(true) sums the scalars.
            addSqlString("SELECT CAST(SCOPE_IDENTITY() AS int)");
            return execute(() => runBatch(true), pUseTran);
        }

        public int executeNonQuery(string pSql)
        {
            // Runs pSql alone, with no parameters and no transaction of its own, though it joins
            // one already open. execute clears the queues when it ends, so statements queued
            // before this call are dropped and never run.
            return execute(() =>
            {
                using (DbCommand lCommand = createCommand(pSql, new DbParameter[0]))
                {
                    return lCommand.ExecuteNonQuery();
                }
            }, false);
        }

        /// <summary>
        /// Inside the manager's transaction, the run joins it and nothing is committed here. With
        /// pUseTran, a transaction is begun, then committed and the connection closed. Otherwise
        /// the connection is opened and closed around the run. Only a transaction begun here is
        /// rolled back on error, and the exception is rethrown.
        /// </summary>
        private int execute(Func<int> pRun, bool pUseTran)
        {
            bool lOwnTran = false;
            try
            {
                if (dbTran != null)
                {
                    affectedRecord = pRun();
                }
                else if (pUseTran)
                {
                    lOwnTran = true;
                    beginTransaction();
                    affectedRecord = pRun();
                    commitTransaction(true);
                }
                else
                {
                    openConnection();
                    try
                    {
                        affectedRecord = pRun();
                    }
                    finally
                    {
                        closeConnection();
                    }
                }
                return affectedRecord;
            }
            catch
            {
                if (lOwnTran)
                {
                    rollbackTransaction(true);
                }
                throw;
            }
            finally
            {
                // Cleared on success and on failure alike, so statements from a failed run are
                // never sent again with the next one.
                _Batch.Clear();
                _BatchParameters.Clear();
                _Batches.Clear();
            }
        }

        /// <summary>
        /// A reader over pSql with the parameters built for it. Outside a transaction, closing the
        /// reader closes a connection this agent opened.
        /// </summary>
        internal DbDataReader executeReader(string pSql)
        {
            CommandBehavior lBehavior = CommandBehavior.Default;
            if (dbTran == null)
            {
                SuccessFailResult lResult = manager.openReaderConnection(ref lBehavior);
                if (lResult.mResult == EMSuccessFail.fail)
                {
                    throw new DBProxyException(lResult.mInfo);
                }
            }
            // This command takes over the pending parameters and clears the list, so the next
            // statement starts with none. Disposing the command leaves the returned reader open.
            List<DbParameter> lParameters = new List<DbParameter>(_PendingParameters);
            _PendingParameters.Clear();
            try
            {
                using (DbCommand lCommand = createCommand(pSql, lParameters))
                {
                    return lCommand.ExecuteReader(lBehavior);
                }
            }
            catch
            {
                // Outside a transaction, the connection is closed here on failure, since no reader
                // exists to close it.
                if (dbTran == null)
                {
                    manager.closeConnection();
                }
                throw;
            }
        }

        internal object executeScalar(string pSql)
        {
            using (DbDataReader lReader = executeReader(pSql))
            {
                // null when the query returns no row. Disposing the reader releases the connection
                // as executeReader set it up.
                return lReader.Read() ? lReader.GetValue(0) : null;
            }
        }

        public YesNoResult tableExist(string pTableName)
        {
            // clearElement runs first so leftover pending parameters aren't bound to this query.
            // The name is matched in every schema, so any table with that name counts.
            clearElement();
            string lSql = "SELECT COUNT(*) FROM [INFORMATION_SCHEMA].[TABLES] WHERE [TABLE_NAME] = " + addParameter(pTableName);
            return Convert.ToInt32(executeScalar(lSql)) > 0 ? YesNoResult.yes : YesNoResult.no;
        }
        #endregion

        public void Dispose()
        {
            if (mConnectionManager != null)
            {
                // The connection is read before the manager is disposed. Setting
                // mConnectionManager to null afterwards makes a second Dispose do nothing.
                DbConnection lConnection = mConnectionManager.mConnection;
                mConnectionManager.Dispose();
                // A connection this agent created is closed even if it was already open when
                // closeConnection ran.
                if (_OwnConnection && lConnection != null)
                {
                    lConnection.Dispose();
                }
                mConnectionManager = null;
            }
        }
    }

    /// <summary>
    /// DBAgent for Microsoft SQL Server.
    /// </summary>
    public class SqlAgent : DBAgent
    {
        public SqlAgent()
            : base(SupportDb.sqlServer)
        {
        }

        public SqlAgent(string pConnectionString)
            : this()
        {
            // Builds a manager that owns a connection made from pConnectionString.
            createConnectionManager(SupportDb.sqlServer, pConnectionString);
        }

        public int getCount(string pTableName)
        {
            // executeReader takes every pending parameter, so any left from earlier calls are
            // bound to this command as well.
            return Convert.ToInt32(executeScalar("SELECT COUNT(*) FROM " + quoteName(pTableName)));
        }

        /// <summary>
        /// At most pageSize rows of the table, all of them when pageSize is 0.
        /// </summary>
        public DataTable select(string pTableName)
        {
            string lTop = pageSize > 0 ? "TOP (" + pageSize + ") " : "";
            DataTable lTable = new DataTable(pTableName);
            using (DbDataReader lReader = executeReader("SELECT " + lTop + "* FROM " + quoteName(pTableName)))
            {
                // DataTable.Load reads the reader to its end; disposing the reader then releases
                // the connection.
                lTable.Load(lReader);
            }
            return lTable;
        }
    }

    public static class DBAgentFactory
    {
        public static DBAgent getDBAgent(SupportDb pDbType)
        {
            // SqlAgent for SQL Server. Every other type gets a plain DBAgent, whose
            // createParameter makes OleDb parameters.
            if (pDbType == SupportDb.sqlServer)
            {
                return new SqlAgent();
            }
            return new DBAgent(pDbType);
        }
    }
}
