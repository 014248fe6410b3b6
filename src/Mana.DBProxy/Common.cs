/*
 * Shared kinds used by DBAgent: how a condition compares and is joined to the one before it, how a
 * field value is written into SQL, and the proxy's two exception types.
 */
using System;

namespace Mana.DBProxy.Common
{
    /// <summary>
    /// 条件的比较方式。
    /// </summary>
    public enum CompareType
    {
        Equal,
        NotEqual,
        Between,
        NotBetween,
        ge,
        gt
    }

    /// <summary>
    /// 条件之间的逻辑关系。
    /// </summary>
    public enum LogicType
    {
        And
    }

    /// <summary>
    /// 参数的类型：值，或原样写入SQL的数据库函数表达式。
    /// </summary>
    public enum EMParameterType
    {
        Value,
        DBFunction
    }
}

namespace Mana.DBProxy
{
    /// <summary>
    /// DBAgent throws this when no manager exists, when a connection fails to open, and when a
    /// delete has no conditions.
    /// </summary>
    public class DBProxyException : Exception
    {
        public DBProxyException(string pMessage) : base(pMessage) { }
    }

    public class DBArmorException : Exception
    {
        public DBArmorException(string pMessage) : base(pMessage) { }
    }
}
