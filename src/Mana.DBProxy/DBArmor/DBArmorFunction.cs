/*
 * Runs reads and single-entity writes for one entity type by driving the DBAgent held by a
 * DbArmorBase, which supplies conditions, selected fields, parameters, row loading and change
 * events. Reads build a SELECT from what the armour added and load each row through
 * loadFromReader. They then clear the query and run the linked selects. Writes hand write a lambda
 * that checks and queues statements; write runs them, stores any error text in the armour's info,
 * clears the agent and raises the event. Every access to the agent goes through a property that
 * first stamps this entity's parent-table columns on it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Reflection;
using System.Security;
using System.Security.Permissions;
using Mana.ShareModuleV201;

namespace Mana.DBProxy.DBArmor
{
    /// <summary>
    /// The reads and the single-entity writes of a DbArmorBase, built on its helpers. A write that
    /// fails returns false and leaves the reason in the armour's info.
    /// </summary>
    public class DBArmorFunction<T> where T : EntityBase, new()
    {
        protected DbArmorBase<T> mArmor;
        /// <summary>
        /// Holds fields of the immediate base class only. With Sub : Base, where Base declares Name
        /// with a DBField attribute and no database name, and Code with mDBFiledName C, this is
        /// {Name, C}. Properties without the attribute are left out.
        /// </summary>
        private readonly string[] _ParentFields;
        /// <summary>
        /// First writable property whose DBField attribute sets mAutoIdentity. It is null when
        /// there is none, and then an insert doesn't read an identity back.
        /// </summary>
        private readonly PropertyInfo _Identity;

        public DBArmorFunction(DbArmorBase<T> pArmor)
        {
            mArmor = pArmor;
            // As DbArmorBase names them: a field declared on the parent class of a joined entity
            // is a column of the parent table.
            _ParentFields = typeof(T).GetProperties().Where(p => p.DeclaringType == typeof(T).BaseType)
                .Select(p => new { p, a = (DBFieldAttribute)Attribute.GetCustomAttribute(p, typeof(DBFieldAttribute)) })
                .Where(p => p.a != null).Select(p => string.IsNullOrEmpty(p.a.mDBFiledName) ? p.p.Name : p.a.mDBFiledName).ToArray();
            _Identity = typeof(T).GetProperties().FirstOrDefault(p => p.CanWrite
                && Attribute.GetCustomAttribute(p, typeof(DBFieldAttribute)) is DBFieldAttribute a && a.mAutoIdentity);
        }

        /// <summary>
        /// Stamps the parent columns on every access, so fieldName qualifies columns for this
        /// entity whenever this class builds SQL.
        /// </summary>
        private DBAgent agent
        {
            get
            {
                mArmor.mDBAgent.mParentFields = _ParentFields;
                return mArmor.mDBAgent;
            }
        }

        #region 读取
        /// <summary>
        /// 以调用者在mDBAgent上设置的条件和排序读取。
        /// </summary>
        public virtual DBList<T> getListByOuterCondition(string pSubsetName = "")
        {
            // Uses the conditions and orders already on the agent; readList clears them
            // afterwards.
            mArmor.addSelectFromData(pSubsetName);
            return readList(pSubsetName);
        }

        /// <summary>
        /// 以DBCondition定义的命名条件读取，条件值取自mCondition。
        /// </summary>
        public virtual DBList<T> getDBListByCondition(string pConditionName, string pSubsetName = "")
        {
            // The named condition is added to whatever conditions are already on the agent.
            mArmor.addDefindCondition(pConditionName);
            mArmor.addSelectFromData(pSubsetName);
            return readList(pSubsetName);
        }

        /// <summary>
        /// 读取全部数据，按调用者加的排序。
        /// </summary>
        public virtual DBList<T> getAllList(string pSubsetName)
        {
            // Drops only the conditions; orders already on the agent still apply.
            agent.clearCondition();
            mArmor.addSelectFromData(pSubsetName);
            return readList(pSubsetName);
        }

        /// <summary>
        /// Rows are numbered from 0 for loadFromReader. clearQuery runs even if the read fails, so
        /// conditions and orders never carry into the next query. Linked selects run only after the
        /// reader is closed, and they receive the agent's transaction so they can run inside it.
        /// </summary>
        private DBList<T> readList(string pSubsetName)
        {
            DBList<T> lList = new DBList<T>();
            try
            {
                using (DbDataReader lReader = agent.executeReader(agent.createSelect()))
                {
                    int lRow = 0;
                    while (lReader.Read())
                    {
                        lList.addNotEvent(mArmor.loadFromReader(lReader, lRow++, pSubsetName));
                    }
                }
            }
            finally
            {
                agent.clearQuery();
            }
            foreach (T lData in lList)
            {
                mArmor.callLinkSelect(lData, agent.dbTran);
            }
            return lList;
        }

        /// <summary>
        /// 按主键判断数据是否存在。
        /// </summary>
        public virtual bool existByKey(T pData)
        {
            // Conditions are cleared first, so the count looks at the key alone. info is written
            // only when the row is missing.
            agent.clearElement();
            mArmor.addKeyCondition(pData);
            if (countRows() > 0)
            {
                return true;
            }
            mArmor.info = "数据不存在";
            return false;
        }

        /// <summary>
        /// COUNT(*) over the agent's conditions and join. clearElement runs even when the count
        /// fails, leaving selects and orders for the next query.
        /// </summary>
        private int countRows()
        {
            try
            {
                return Convert.ToInt32(agent.executeScalar(agent.createSelect(true)));
            }
            finally
            {
                agent.clearElement();
            }
        }

        /// <summary>
        /// 是否有主键不同而唯一字段相同的数据。
        /// </summary>
        private bool uniqueUsed(T pData)
        {
            // When no property is marked DBUnique, inherited ones included, no query is run.
            // Otherwise the count matches rows that addUniqueExculdeKeyCondition selects: same
            // unique values, different key.
            if (!typeof(T).GetProperties().Any(p => p.IsDefined(typeof(DBUniqueAttribute), true)))
            {
                return false;
            }
            agent.clearElement();
            mArmor.addUniqueExculdeKeyCondition(pData);
            if (countRows() > 0)
            {
                mArmor.info = "唯一字段的值已存在";
                return true;
            }
            return false;
        }
        #endregion

        #region 写入
        /// <summary>
        /// Checks run in order: does the key exist (skipped with pNotCheckKeyExist), are the unique
        /// fields taken, then the statements are queued. For a joined entity the parent-table row
        /// is queued before the subclass row. A parameter build that isn't success just leaves that
        /// INSERT out and the write still goes on. When _Identity is set, write reads the new
        /// identity back.
        /// </summary>
        public virtual bool insertByKey(T pData, bool pRaiseEvent, bool pNotCheckKeyExist, bool pUseTran)
        {
            return write(pData, pRaiseEvent, pUseTran, DataRowState.Added, _Identity, () =>
            {
                if (!pNotCheckKeyExist && existByKey(pData))
                {
                    mArmor.info = "主键已存在";
                    return false;
                }
                if (uniqueUsed(pData))
                {
                    return false;
                }
                agent.clearElement();
                if (agent.mJoinParent)
                {
                    if (mArmor.createParameterFromDataForParentClass(pData, true).mResult == EMHandleResult.success)
                    {
                        agent.addSqlString(agent.createInsert(true));
                    }
                    agent.clearElement();
                    if (mArmor.createParameterFromDataForSubClass(pData, true).mResult == EMHandleResult.success)
                    {
                        agent.addSqlString(agent.createInsert(false));
                    }
                }
                else if (mArmor.createParameterFromData(pData, true).mResult == EMHandleResult.success)
                {
                    agent.addSqlString(agent.createInsert(false));
                }
                return true;
            });
        }

        /// <summary>
        /// It never asks for a transaction of its own, so outside a caller's transaction the queued
        /// updates run without one. A joined entity updates the subclass table first and then the
        /// parent. clearElement between them gives each UPDATE its own values and key condition,
        /// and pSubsetName narrows the fields the armour sets.
        /// </summary>
        public virtual bool updateByKey(T pData, bool pRaiseEvent, string pSubsetName)
        {
            return write(pData, pRaiseEvent, false, DataRowState.Modified, null, () =>
            {
                if (uniqueUsed(pData))
                {
                    return false;
                }
                agent.clearElement();
                if (agent.mJoinParent)
                {
                    if (mArmor.createParameterFromDataForSubClass(pData, false, pSubsetName).mResult == EMHandleResult.success)
                    {
                        addUpdate(pData, false);
                    }
                    agent.clearElement();
                    if (mArmor.createParameterFromDataForParentClass(pData, false, pSubsetName).mResult == EMHandleResult.success)
                    {
                        addUpdate(pData, true);
                    }
                }
                else if (mArmor.createParameterFromData(pData, false, pSubsetName).mResult == EMHandleResult.success)
                {
                    addUpdate(pData, false);
                }
                return true;
            });
        }

        private void addUpdate(T pData, bool pSecondTable)
        {
            // The key condition is added after the field values and becomes the WHERE. An undo
            // result, with nothing to set, queues nothing.
            mArmor.addKeyCondition(pData);
            HandleResult<string> lResult = agent.createUpdate(pSecondTable);
            if (lResult.mResult == EMHandleResult.done)
            {
                agent.addSqlString(lResult.mValue);
            }
        }

        /// <summary>
        /// The conditions aren't cleared between the two deletes, so the parent delete uses the
        /// same key columns, bound again as new parameters by its own createWhere. The subclass row
        /// is deleted first.
        /// </summary>
        public virtual bool deleteByKey(T pData, bool pRaiseEvent)
        {
            return write(pData, pRaiseEvent, false, DataRowState.Deleted, null, () =>
            {
                agent.clearElement();
                mArmor.addKeyCondition(pData);
                agent.addSqlString(agent.createDelete());
                if (agent.mJoinParent)
                {
                    agent.addSqlString(agent.createDeleteSecondTable());
                }
                return true;
            });
        }

        /// <summary>
        /// Queues the statements through pQueue and runs them; an error becomes false with info.
        /// An insert sets pIdentity to the identity it created, which is then the affected record.
        /// </summary>
        private bool write(T pData, bool pRaiseEvent, bool pUseTran, DataRowState pState, PropertyInfo pIdentity, Func<bool> pQueue)
        {
            try
            {
                if (!pQueue())
                {
                    return false;
                }
                if (pIdentity == null)
                {
                    agent.executeSqlString(pUseTran);
                }
                else
                {
                    // executeInsertIdentity returns an int, and ChangeType converts it to the
                    // property's type, e.g. long.
                    pIdentity.SetValue(pData, Convert.ChangeType(agent.executeInsertIdentity(pUseTran), pIdentity.PropertyType), null);
                }
            }
            catch (Exception ex)
            {
                mArmor.info = ex.Message;
                return false;
            }
            finally
            {
                agent.clearElement();
            }
            if (pRaiseEvent)
            {
                mArmor.autoRaiseDataChangedEvent(pState, pData);
            }
            return true;
        }
        #endregion
    }

    public class SqlDBArmorFunction<T> : DBArmorFunction<T> where T : EntityBase, new()
    {
        public SqlDBArmorFunction(DbArmorBase<T> pArmor) : base(pArmor) { }
    }

    public class OleDBArmorFunction<T> : DBArmorFunction<T> where T : EntityBase, new()
    {
        public OleDBArmorFunction(DbArmorBase<T> pArmor) : base(pArmor) { }
    }

    public class DBArmorStatistics<T> where T : EntityBase, new()
    {
        protected DbArmorBase<T> mArmor;

        public DBArmorStatistics(DbArmorBase<T> pArmor)
        {
            mArmor = pArmor;
        }
    }

    public class SqlDBArmorStatistics<T> : DBArmorStatistics<T> where T : EntityBase, new()
    {
        public SqlDBArmorStatistics(DbArmorBase<T> pArmor) : base(pArmor) { }
    }

    public class DBOutput<T> where T : EntityBase, new()
    {
        protected DbArmorBase<T> mArmor;

        public DBOutput(DbArmorBase<T> pArmor)
        {
            mArmor = pArmor;
        }
    }

    /// <summary>
    /// The strong-name check of every DbArmorBase: demands the identity of the assembly signed
    /// with the public key below (the one DbArmorBase holds); false when the demand is refused.
    /// </summary>
    public static class MyStrongNamePermission
    {
        /// <summary>
        /// Hex text, two characters per byte.
        /// </summary>
        private const string _publicKey = "0024000004800000940000000602000000240000525341310004000001000100ddf92244c726a498374b033ab3eecd236708a4a7c8840a266f4b7442c703aa9802431feb24911f883fb374cdfefee9d831130558b07a9b7e12ffdb6cd2856b87e73330838979cb1eb2b0f83fb10f25d711f331dbedf92a9a5c614480fe918cfd39a7926a62555def8cb3bda39f2639d99a86bef8f4836a877449bff2626192af";

        /// <summary>
        /// Parses the hex two characters at a time into a byte array half the string's length. With
        /// a null name and version, the demand accepts any assembly signed with that key, whatever
        /// its name or version.
        /// </summary>
        public static bool strongNamePermission()
        {
            byte[] lKey = new byte[_publicKey.Length / 2];
            for (int i = 0; i < lKey.Length; i++)
            {
                lKey[i] = Convert.ToByte(_publicKey.Substring(i * 2, 2), 16);
            }
            try
            {
                new StrongNameIdentityPermission(new StrongNamePublicKeyBlob(lKey), null, null).Demand();
                return true;
            }
            catch (SecurityException)
            {
                return false;
            }
        }
    }
}
