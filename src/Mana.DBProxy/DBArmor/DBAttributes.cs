/*
 * Declares the attributes that map an entity class to a table or a read-only view, and map each
 * property to a column, a key, a uniqueness group, a sort order, named read and update subsets and
 * named conditions. It also declares the attribute and interface for link classes that are called
 * on insert, update, delete and select. Every attribute only holds data: constructors copy their
 * arguments into public fields, and the other fields are set through named arguments where the
 * attribute is applied. No attribute validates its arguments, so a null or empty name is stored as
 * given.
 */
using System;
using System.Data;
using Mana.DBProxy.Common;

namespace Mana.DBProxy.DBArmor
{
    /// <summary>
    /// 实体对应的表。mJoinParent为真时，实体的父类对应另一张表，两表以主键连接（mJoinTarget为父表的连接字段，空时用同名主键）。
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public class DBTableAttribute : Attribute
    {
        public string mTableName;
        /// <summary>
        /// Matches the flag that EntityBase.commitChanged takes: with that flag, the DBField
        /// properties are copied into _OriginalData so that later values can be compared against
        /// them.
        /// </summary>
        public bool mUseOriginalValue;
        public bool mJoinParent;
        public string mJoinTarget;

        public DBTableAttribute(string pTableName)
        {
            mTableName = pTableName;
        }
    }

    /// <summary>
    /// 实体对应的视图，只读。
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public class DBViewAttribute : Attribute
    {
        public string mTableName;

        public DBViewAttribute(string pTableName)
        {
            mTableName = pTableName;
        }
    }

    /// <summary>
    /// 数据库字段，mDBFiledName为空时用属性名。
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBFieldAttribute : Attribute
    {
        public string mDBFiledName;
        /// <summary>
        /// Starts as an empty string, not null, when no named argument sets it.
        /// </summary>
        public string mInfo = "";
        public bool mAutoIdentity;
        public bool mReadonly;
        public bool mInsertonly;
        public bool mIsDBFunction;
        /// <summary>
        /// Stored as plain text. Nothing in this class checks it against mIsDBFunction.
        /// </summary>
        public string mDBFunctionExpression;
        public bool mNotCheckOriginalValue;

        public DBFieldAttribute(string pDBFiledName = null)
        {
            mDBFiledName = pDBFiledName;
        }
    }

    /// <summary>
    /// Carries no data; only whether a property has it matters.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBKeyAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBUniqueAttribute : Attribute
    {
        public string mUniqueName;

        /// <summary>
        /// The name defaults to an empty string, not null, so an unnamed mark and one named "" hold
        /// the same value.
        /// </summary>
        public DBUniqueAttribute(string pUniqueName = "")
        {
            mUniqueName = pUniqueName;
        }
    }

    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBOrderAttribute : Attribute
    {
        public bool mASC;
        public int mIndex;

        /// <summary>
        /// Defaults to ascending with index 0. mIndex has no range check, so equal or negative
        /// indexes are stored as given.
        /// </summary>
        public DBOrderAttribute(bool pASC = true, int pIndex = 0)
        {
            mASC = pASC;
            mIndex = pIndex;
        }
    }

    /// <summary>
    /// AllowMultiple lets one property belong to several read subsets, one attribute per subset
    /// name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true, AllowMultiple = true)]
    public class DBReadSubsetAttribute : Attribute
    {
        public string mSubsetName;

        public DBReadSubsetAttribute(string pSubsetName)
        {
            mSubsetName = pSubsetName;
        }
    }

    /// <summary>
    /// Without AllowMultiple, a property can name only one update subset, unlike DBReadSubset.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBUpdateSubsetAttribute : Attribute
    {
        public string mSubsetUpdateName;

        public DBUpdateSubsetAttribute(string pSubsetUpdateName)
        {
            mSubsetUpdateName = pSubsetUpdateName;
        }
    }

    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBUpdateMultiAttribute : Attribute
    {
        public string mMultiUpdateName;

        /// <summary>
        /// Also one per property; the name defaults to an empty string.
        /// </summary>
        public DBUpdateMultiAttribute(string pMultiUpdateName = "")
        {
            mMultiUpdateName = pMultiUpdateName;
        }
    }

    /// <summary>
    /// 命名条件，mValue为空时取mCondition中该属性的值。
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true, AllowMultiple = true)]
    public class DBConditionAttribute : Attribute
    {
        public string mConditionName;
        public CompareType mCompareType;
        public string mValue;

        /// <summary>
        /// Equality is the default comparison and null the default mValue. AllowMultiple lets one
        /// property take part in several named conditions, each with its own comparison.
        /// </summary>
        public DBConditionAttribute(string pConditionName, CompareType pCompareType = CompareType.Equal, string pValue = null)
        {
            mConditionName = pConditionName;
            mCompareType = pCompareType;
            mValue = pValue;
        }
    }

    /// <summary>
    /// Another marker attribute with no fields.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public class DBDataCreatorAttribute : Attribute
    {
    }

    /// <summary>
    /// 标明一个IDBLink类链接到哪个DbArmorBase类。
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true, AllowMultiple = true)]
    public class DBLinkAttribute : Attribute
    {
        public Type mLinkType;

        /// <summary>
        /// AllowMultiple lets one link class name several types, one attribute each. The Type is
        /// stored as given.
        /// </summary>
        public DBLinkAttribute(Type pLinkType)
        {
            mLinkType = pLinkType;
        }
    }

    /// <summary>
    /// 插入、修改、删除、查询时被调用的链接。
    /// </summary>
    public interface IDBLink : IDisposable
    {
        /// <summary>
        /// Each callback receives the sender, the data and the caller's IDbTransaction, so linked
        /// work can run inside that same transaction.
        /// </summary>
        void linkInsert(object pLinkSender, object pLinkData, IDbTransaction pTrans);
        void linkUpdate(object pLinkSender, object pLinkData, IDbTransaction pTrans);
        void linkDelete(object pLinkSender, object pLinkData, IDbTransaction pTrans);
        void linkSelect(object pLinkSender, object pLinkData, IDbTransaction pTrans);
        /// <summary>
        /// The only callback that returns a result, a string, to its caller.
        /// </summary>
        string linkDeleteCheck(object pLinkSender, object pLinkData, IDbTransaction pTrans);
    }
}
