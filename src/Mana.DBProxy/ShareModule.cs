/*
 * Defines shared result types: enums for database kind, success or failure, handling outcome and
 * yes or no, and classes that pair an outcome with a message or a value. The generic
 * SuccessFailResult<T> hides the base class's static success instance and fail factory with typed
 * versions. Calls made through the generic type therefore get results that carry mValue.
 */
using System;

namespace Mana.ShareModuleV201
{
    /// <summary>
    /// 支持的数据库类型。
    /// </summary>
    public enum SupportDb
    {
        sqlServer,
        oleDb,
        access
    }

    /// <summary>
    /// 成功失败的结果类型。
    /// </summary>
    public enum EMSuccessFail
    {
        success,
        fail,
        unknown
    }

    /// <summary>
    /// 处理的结果类型。
    /// </summary>
    public enum EMHandleResult
    {
        done,
        undo,
        success,
        fail
    }

    /// <summary>
    /// 是否的结果。
    /// </summary>
    public enum YesNoResult
    {
        no,
        yes
    }

    /// <summary>
    /// 成功失败的结果，失败时mInfo为原因。
    /// </summary>
    public class SuccessFailResult
    {
        public EMSuccessFail mResult;
        public string mInfo = "";

        public SuccessFailResult(EMSuccessFail pResult, string pInfo = "")
        {
            mResult = pResult;
            // pInfo also defaults to empty, so mInfo is never null unless null is passed.
            mInfo = pInfo;
        }

        /// <summary>
        /// One instance read by every caller, not a fresh object per success.
        /// </summary>
        public static SuccessFailResult mSuccessResult = new SuccessFailResult(EMSuccessFail.success);

        public static SuccessFailResult createFailResult(string pInfo)
        {
            return new SuccessFailResult(EMSuccessFail.fail, pInfo);
        }
    }

    /// <summary>
    /// 带值的成功失败结果。
    /// </summary>
    public class SuccessFailResult<T> : SuccessFailResult
    {
        public T mValue;

        public SuccessFailResult(EMSuccessFail pResult, T pValue)
            : base(pResult)
        {
            mValue = pValue;
        }

        /// <summary>
        /// Static fields exist once per closed generic type, so SuccessFailResult&lt;int&gt; and
        /// SuccessFailResult&lt;string&gt; each hold their own instance. Its mValue is the default,
        /// e.g. 0 or null.
        /// </summary>
        public static new SuccessFailResult<T> mSuccessResult = new SuccessFailResult<T>(EMSuccessFail.success, default(T));

        public static SuccessFailResult<T> createSuccessResult(T pValue)
        {
            return new SuccessFailResult<T>(EMSuccessFail.success, pValue);
        }

        public static new SuccessFailResult<T> createFailResult(string pInfo)
        {
            // The base constructor called here sets mInfo to empty, so the message is assigned
            // afterwards; mValue stays at its default.
            SuccessFailResult<T> lResult = new SuccessFailResult<T>(EMSuccessFail.fail, default(T));
            lResult.mInfo = pInfo;
            return lResult;
        }

        public static SuccessFailResult<T> createFailResult(Exception pException)
        {
            // Only the exception's Message is kept. A null exception throws
            // NullReferenceException.
            return createFailResult(pException.Message);
        }
    }

    /// <summary>
    /// 处理结果及其值，默认为undo。
    /// </summary>
    public class HandleResult<T>
    {
        /// <summary>
        /// undo applies for the parameterless constructor. mValue stays default(T) unless the
        /// two-argument constructor is used.
        /// </summary>
        public EMHandleResult mResult = EMHandleResult.undo;
        public T mValue;

        public HandleResult()
        {
        }

        public HandleResult(EMHandleResult pResult)
        {
            mResult = pResult;
        }

        public HandleResult(EMHandleResult pResult, T pValue)
        {
            mResult = pResult;
            mValue = pValue;
        }
    }
}
