/*
 * Wraps one OLE DB connection to a Jet database and one reusable command for transactional
 * updates. The caller supplies the connection through _con, calls Open, CreateCommand and Begin in
 * that order, runs UPDATE_Tran once per statement, and then finishes with Commit or Rollback and
 * Close. Begin attaches the transaction to the command from CreateCommand, so CreateCommand must
 * come first; if the connection is not open, Begin does nothing. read fills a private DataTable
 * with the query given at construction or through Set.
 */
using System;
using System.Data;
using System.Data.OleDb;
using KiriToDotNetConvert.Lib;
using KiriToDotNetConvert.Properties;

namespace KiriToDotNetConvert.Lib
{
    public class ClsAccessDB
    {
        private OleDbConnection m_con;
        private OleDbTransaction transaction = null;

        private string _strSQL;
        private DataTable _table = new DataTable();

        public OleDbConnection _con
        {
            set { m_con = value; }
            get { return m_con; }
        }

        private OleDbCommand myCommand = null;
        public string ConnectionStr { get; set; }

        public ClsAccessDB()
        {
        }

        public ClsAccessDB(string strSQL)
        {
            _strSQL = strSQL;
        }

        public void Set(string strSQL)
        {
            _strSQL = strSQL;
        }

        public void Open(string dbPathName)
        {
            // The provider string is rebuilt on every call, but the connection only takes it when
            // closed; an already open connection keeps its original source.
            ConnectionStr = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + dbPathName;
            if (_con.State == ConnectionState.Closed)
            {
                this._con.ConnectionString = ConnectionStr;
                this._con.Open();
            }
        }

        /// <summary>
        /// テーブル検索
        /// </summary>
        public void read()
        {
            OleDbCommand cmd = new OleDbCommand(_strSQL, _con);
            OleDbDataAdapter adapter = new OleDbDataAdapter(cmd);

            adapter.Fill(_table);

            cmd.Dispose();
            adapter.Dispose();
        }

        /// <summary>
        /// トランザクション更新
        /// </summary>
        public int UPDATE_Tran(string sql)
        {
            int e = 0;
            // The same command object, bound to the transaction by Begin, runs each statement.
            myCommand.CommandText = sql;
            try
            {
                e = myCommand.ExecuteNonQuery();
            }
            catch (Exception)
            {
                // A failing statement rolls back everything done in this transaction before the
                // exception reaches the caller, so the caller has nothing left to roll back.
                this.Rollback();
                throw;
            }
            return e;
        }

        /// <summary>
        /// トランザクション処理開始
        /// </summary>
        public void Begin()
        {
            try
            {
                if (this.IsOpen() == true)
                {
                    //  デフォルト引数はIsolationLevel.ReadCommitted
                    //  読み取られたデータは、現在の トランザクションが完了するまでは、
                    //  他の トランザクションで変更および追加できます
                    this.transaction = _con.BeginTransaction();
                    myCommand.Connection = _con;
                    myCommand.Transaction = transaction;
                }
            }
            catch (OleDbException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private bool IsOpen()
        {
            if (_con.State == ConnectionState.Open)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// コミット
        /// </summary>
        public void Commit()
        {
            this.transaction.Commit();
        }

        /// <summary>
        /// ロールバック
        /// </summary>
        public void Rollback()
        {
            this.transaction.Rollback();
        }


        /// <summary>
        /// コマンドパラメータの作成
        /// </summary>
        public void CreateCommand()
        {
            if (_con.State == ConnectionState.Closed)
            {
                this._con.ConnectionString = ConnectionStr;
                this._con.Open();
            }
            // Command text starts empty; UPDATE_Tran sets it per statement.
            myCommand = new OleDbCommand("", _con);
        }

        public void Close()
        {
            if (myCommand != null)
            {
                myCommand.Dispose();
            }
            // Only closes an open connection; disposal is left to the owner of the connection.
            if (_con.State == ConnectionState.Open)
            {
                _con.Close();
            }
        }
    }
}
