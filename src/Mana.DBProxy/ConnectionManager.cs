/*
 * Creates or borrows an ADO.NET connection and transaction, with behaviour chosen by which
 * constructor ran. From a connection string it builds and owns the connection. From an external
 * connection it opens it only when closed and closes only what it opened. From an external
 * transaction it never opens, closes, commits or rolls back. openConnection records the state
 * before opening, and closeConnection closes only when that recorded state is Closed and no reader
 * has taken over closing. A transaction started by beginTransaction ends through
 * commitTransaction, rollbackTransaction, or the commit inside closeConnection; bindTransaction
 * attaches it to commands.
 */
using System;
using System.Data.OleDb;
using System.Data.SqlClient;
using Mana.ShareModuleV201;

namespace Mana.DBProxy
{
    /// <summary>
    /// A typical call order is: construct, then openConnection or beginTransaction, then run
    /// commands after bindTransaction, then commit or roll back, and finally closeConnection or
    /// Dispose.
    /// </summary>
    public class ConnectionManager : IDisposable
    {
        #region 成员
        /// <summary>
        /// Stays null in connection-string mode until createConnection runs, which happens lazily
        /// from openConnection, openReaderConnection or beginTransaction.
        /// </summary>
        protected System.Data.Common.DbConnection _Connection;
        /// <summary>
        /// Public and writable; a non-null value is what mIsInTransaction and bindTransaction test,
        /// and in owned mode closeConnection commits it.
        /// </summary>
        public System.Data.Common.DbTransaction _Transaction;
        /// <summary>
        /// The connection state seen before the latest open. closeConnection only closes when this
        /// is Closed.
        /// </summary>
        protected System.Data.ConnectionState _previousConnectionState;
        /// <summary>
        /// Every constructor overwrites this value, so the initializer only matters before
        /// construction finishes.
        /// </summary>
        protected SupportDb _DbType = SupportDb.sqlServer;
        /// <summary>
        /// 数据库类型。
        /// </summary>
        public SupportDb mDbType { get { return _DbType; } }
        /// <summary>
        /// 数据库连接字符串。
        /// </summary>
        public string mConnectionString { get { return _ConnectionString; } }
        /// <summary>
        /// 数据库连接字符串。
        /// </summary>
        public string _ConnectionString { get; set; }
        /// <summary>
        /// 表示是否使用外部的数据连接，在构造时候就建立，当该值为真时，open/close都不会发生效果.
        /// </summary>
        protected bool _isOutConnection { get; set; }
        /// <summary>
        /// 表示是否使用外部的数据处理事务，在构造时候就建立，当该值为真时,open/close/commit/rollback都不会发生效果.
        /// </summary>
        protected bool _isOutTran { get; set; }
        /// <summary>
        /// 是否需要关闭连接，拓供读取器使用
        /// </summary>
        public bool mCloseConnectionByReader { get; set; }
        /// <summary>
        /// 外界可以看到的数据连接，只能读
        /// </summary>
        public System.Data.Common.DbConnection mConnection { get { return _Connection; } }
        /// <summary>
        /// 外界可以看到的数据连接，只能读
        /// </summary>
        public System.Data.Common.DbTransaction mTransaction { get { return _Transaction; } }
        #endregion
        /// <summary>
        /// 构造函数。
        /// </summary>
        /// <param name="pDbType">数据库类型。</param>
        /// <param name="pConnectionString">数据库连接字符串。</param>
        public ConnectionManager(SupportDb pDbType, string pConnectionString)
        {
            _DbType = pDbType;
            // Owned mode: nothing is created here. The connection object is built on first open,
            // and an empty string only fails at that point.
            _isOutConnection = false;
            _isOutTran = false;
            _ConnectionString = pConnectionString;
        }
        /// <summary>
        /// 构造函数。
        /// </summary>
        /// <param name="pDbType">数据库类型</param>
        /// <param name="pConnection">数据库连接ADO对象</param>
        public ConnectionManager(SupportDb pDbType, System.Data.Common.DbConnection pConnection)
        {
            _DbType = pDbType;
            _isOutConnection = true;
            _isOutTran = false;
            _Connection = pConnection;
            // An external connection that is already open records Open here, so closeConnection
            // will never close it unless openConnection later opens it itself.
            _previousConnectionState = _Connection.State;
            _ConnectionString = pConnection.ConnectionString;
        }
        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="pDbType">数据库类型</param>
        /// <param name="pTransaction">数据库事务ADO对象</param>
        public ConnectionManager(SupportDb pDbType, System.Data.Common.DbTransaction pTransaction)
        {
            this._DbType = pDbType;
            this._isOutConnection = true;
            this._isOutTran = true;
            this._Transaction = pTransaction;
            // The connection comes from the transaction. Every open and close path returns early
            // in this mode, so no previous state is recorded.
            _Connection = pTransaction.Connection;
            _ConnectionString = _Connection.ConnectionString;
        }
        #region 属性
        /// <summary>
        /// 是否在Transaction中。
        /// </summary>
        public bool mIsInTransaction
        {
            get
            {
                // True for both an external transaction and one started by beginTransaction.
                if (null == _Transaction)
                {
                    return false;
                }
                return true;
            }
        }
        /// <summary>
        /// 连接是否是打开的状态。
        /// </summary>
        public bool mConnectionIsOpen
        {
            get
            {
                // Null in connection-string mode until the first open creates the connection.
                if (null == mConnection)
                {
                    return false;
                }
                return mConnection.State == System.Data.ConnectionState.Open;
            }
        }

        #endregion
        /// <summary>
        /// 打开连接。
        /// </summary>
        /// <returns>错误信息</returns>
        public SuccessFailResult openConnection()
        {
            if (_isOutTran || _isOutConnection)
            {
                if (!_isOutTran)
                {
                    // State is a flags value, so this tests the Open bit. A connection that is
                    // connecting or executing but already open is left alone.
                    if (0 == (_Connection.State & System.Data.ConnectionState.Open))
                    {
                        // Marks the connection as opened by this manager, so that the matching
                        // closeConnection closes it again.
                        _previousConnectionState = System.Data.ConnectionState.Closed;
                        _Connection.Open();
                    }
                }
                // Reached without action when the transaction is external or the connection was
                // already open.
                return SuccessFailResult.mSuccessResult;
            }
            if (null == _Connection)
            {
                if (string.IsNullOrEmpty(_ConnectionString))
                {
                    return SuccessFailResult.createFailResult("DBProxy需要数据库连接");
                }
                // Builds an OleDb or SqlClient connection from _DbType; the string was checked
                // just above.
                this.createConnection();
            }
            // Overwritten on every call: if the connection is already open, Open is recorded and
            // the next closeConnection leaves it open.
            _previousConnectionState = _Connection.State;
            if (System.Data.ConnectionState.Closed == _Connection.State)
            {
                _Connection.Open();
            }
            return SuccessFailResult.mSuccessResult;
        }
        /// <summary>
        /// 为读取器打开读连接，如果属于外部给定或不是关闭状态，只会返回，不会关闭。
        /// </summary>
        /// <param name="pCmdBehavior"></param>
        /// <returns></returns>
        public SuccessFailResult openReaderConnection(ref System.Data.CommandBehavior pCmdBehavior)
        {
            if (_isOutTran || _isOutConnection)
            {
                // External modes default to Default, so a reader never closes a connection this
                // manager did not open.
                pCmdBehavior = System.Data.CommandBehavior.Default;
                if (!_isOutTran)
                {
                    if ((_Connection.State & System.Data.ConnectionState.Open) != System.Data.ConnectionState.Open)
                    {
                        _previousConnectionState = System.Data.ConnectionState.Closed;
                        _Connection.Open();
                        // CloseConnection makes closing the reader close the connection, because
                        // this manager opened it.
                        pCmdBehavior = System.Data.CommandBehavior.CloseConnection;
                    }
                }
                return SuccessFailResult.mSuccessResult;
            }
            if (null == _Connection)
            {
                if (string.IsNullOrEmpty(_ConnectionString))
                {
                    return SuccessFailResult.createFailResult("DBProxy需要数据库连接");
                }
                this.createConnection();
            }
            // Only a connection opened here is left for the reader to close; one already open stays
            // open, with the state that openConnection recorded.
            if (System.Data.ConnectionState.Closed == _Connection.State)
            {
                _previousConnectionState = System.Data.ConnectionState.Closed;
                _Connection.Open();
                // In owned mode the caller's pCmdBehavior passes through unchanged unless the
                // connection is opened here.
                pCmdBehavior = System.Data.CommandBehavior.CloseConnection;
            }
            return SuccessFailResult.mSuccessResult;
        }
        /// <summary>
        /// 关闭连接
        /// </summary>
        public void closeConnection()
        {
            if (_isOutTran || _isOutConnection)
            {
                // Closes only a borrowed connection that this manager opened itself, and only when
                // no reader is set to close it.
                if (!_isOutTran
                    && System.Data.ConnectionState.Closed == this._previousConnectionState
                    && !mCloseConnectionByReader)
                {
                    if (System.Data.ConnectionState.Open == _Connection.State)
                    {
                        _Connection.Close();
                    }
                }
                return;
            }
            // A pending owned transaction is committed, not rolled back, when the connection is
            // closed. Code that wants a rollback must call rollbackTransaction first.
            if (null != this._Transaction)
            {
                this._Transaction.Commit();
                if (System.Data.ConnectionState.Closed == this._previousConnectionState
                    && !mCloseConnectionByReader
                    && System.Data.ConnectionState.Open == _Connection.State)
                {
                    _Connection.Close();
                }
                // Cleared so that mIsInTransaction turns false and a later beginTransaction can
                // start over.
                this._Transaction = null;
                return;
            }
            // Nothing was ever opened, so there is nothing to close.
            if (null == _Connection)
            {
                return;
            }

            // Closes only when this manager's last open found the connection closed and no reader
            // owns the close.
            if (System.Data.ConnectionState.Closed == this._previousConnectionState
                && !mCloseConnectionByReader
                && _Connection.State == System.Data.ConnectionState.Open)
            {
                _Connection.Close();
            }
        }

        /// <summary>
        /// 建立连接对象。
        /// </summary>
        /// <returns>错误信息</returns>        
        protected SuccessFailResult createConnection()
        {
            // Precondition: a non-empty connection string. Otherwise a failure result is returned
            // and _Connection is not touched.
            if (!string.IsNullOrEmpty(_ConnectionString))
            {
                //使用连接
                switch (_DbType)
                {
                    case SupportDb.oleDb:
                        _Connection = new System.Data.OleDb.OleDbConnection(_ConnectionString);
                        break;
                    case SupportDb.sqlServer:
                        _Connection = new System.Data.SqlClient.SqlConnection(_ConnectionString);
                        break;
                    // Any other SupportDb value yields a failure result and leaves _Connection
                    // unchanged.
                    default:
                        return SuccessFailResult.createFailResult("不支持的数据库类型");
                }
                return SuccessFailResult.mSuccessResult;
            }
            return SuccessFailResult.createFailResult("DBProxy.ConnectionManager需要数据库连接字符串生成数据库连接");
        }
        /// <summary>
        /// 开始事务
        /// </summary>
        /// <returns></returns>
        public virtual void beginTransaction()
        {
            // 如果是事务已经有了，就不能再建立事务了，也不能连接等了.
            if (this._isOutTran)
            {
                // The external transaction is already the active one, so nothing is started.
                return;
            }
            //如果是外界连接ADO.连接存在，就不需要再建立任何东西.
            if (this._isOutConnection)
            {
                // With a borrowed connection no transaction is started, so mTransaction stays null
                // and commands run without one.
                return;
            }
            //如果当前没有连接，就建立连接
            if (null == _Connection)
            {
                this.createConnection();
            }
            //如果连接没有打开，就打开
            this.openConnection();
            // After this, the transaction is committed by commitTransaction, or implicitly by
            // closeConnection if neither commit nor rollback runs.
            _Transaction = _Connection.BeginTransaction();
            _isOutTran = false;
            _isOutConnection = false;
        }
        /// <summary>
        /// 提交事务。
        /// </summary>
        /// <param name="pCloseConnection"></param>
        /// <returns></returns>
        public virtual void commitTransaction(bool pCloseConnection = false)
        {
            if (null == _Connection)
            {
                // Each guard returns silently: there is no connection, no transaction, or the
                // transaction belongs to the caller.
                return;
            }
            if (null == _Transaction)
            {
                return;
            }
            if (this._isOutConnection || this._isOutTran)
            {
                return;
            }
            // If the connection is no longer open, the transaction is left pending and
            // _Transaction keeps its value.
            if (_Connection.State == System.Data.ConnectionState.Open)
            {
                if (null != _Transaction)
                {
                    _Transaction.Commit();
                    _Transaction.Dispose();
                    _Transaction = null;
                }
                if (pCloseConnection)
                {
                    // _Transaction is already null here, so closeConnection takes its plain close
                    // path instead of committing again.
                    this.closeConnection();
                }
            }
        }
        /// <summary>
        /// 回滚事务。
        /// </summary>
        /// <param name="pCloseConnection"></param>
        /// <returns></returns>
        public virtual void rollbackTransaction(bool pCloseConnection = false)
        {
            if (null == _Connection)
            {
                return;
            }
            if (null == _Transaction)
            {
                return;
            }
            if (this._isOutConnection || this._isOutTran)
            {
                return;
            }
            // Same guards and order as commitTransaction, with Rollback in place of Commit.
            if (_Connection.State == System.Data.ConnectionState.Open)
            {
                if (null != _Transaction)
                {
                    _Transaction.Rollback();
                    _Transaction.Dispose();
                    _Transaction = null;
                }
                if (pCloseConnection)
                {
                    // The transaction is cleared first, so closeConnection only closes and does
                    // not commit.
                    this.closeConnection();
                }
            }
        }
        /// <summary>
        /// 绑定事务
        /// </summary>
        /// <param name="pCommand"></param>
        public virtual void bindTransaction(System.Data.Common.DbCommand pCommand)
        {
            if (null != mTransaction)
            {
                // Attaches any active transaction, external or owned; without one the command's
                // Transaction is left as it was.
                pCommand.Transaction = this.mTransaction;
            }
        }
        #region IDisposable
        /// <summary>
        /// Guards against running the cleanup twice.
        /// </summary>
        private bool disposedValue = false;

        /// <summary>
        /// Only an explicit Dispose runs closeConnection, which may commit a pending transaction.
        /// The finalizer path only drops references.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    //managed
                    this.closeConnection();
                }
                _Connection = null;
                _Transaction = null;
            }
            // Set after the first call, so the finalizer that still runs after Dispose finds
            // nothing to do.
            this.disposedValue = true;
        }
        ~ConnectionManager()
        {
            // Finalizer path: managed objects are not touched here.
            Dispose(false);
        }
        public void Dispose()
        {
            // Disposes managed resources and sets the flag; GC.SuppressFinalize is not called, so
            // the finalizer still runs later and exits at once.
            Dispose(true);
        }
        #endregion
    }
}
