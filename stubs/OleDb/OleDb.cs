// Stand-in for Microsoft Jet OLE DB and the School PRO Access database, which this machine lacks
// (Mono's System.Data.OleDb is not implemented). These classes take the place of System.Data's and
// hand the work to Mono.Data.Sqlite: the file named by "Data Source=" is an SQLite database made
// from stubs/Kaikei.sql. The one Jet form that SQLite does not take, the date literal
// #yyyy/MM/dd HH:mm:ss#, is turned into a quoted string.
using System.Data.Common;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public class OleDbConnection : IDisposable
    {
        internal SqliteConnection Sqlite;

        public string ConnectionString { get; set; }

        public ConnectionState State
        {
            get { return Sqlite == null ? ConnectionState.Closed : Sqlite.State; }
        }

        /// <summary>
        /// Open takes only Data Source from the connection string and ignores Provider. The real
        /// OleDbConnection refuses a string with no Provider.
        /// </summary>
        public void Open()
        {
            DbConnectionStringBuilder jet = new DbConnectionStringBuilder();
            jet.ConnectionString = ConnectionString;
            SqliteConnectionStringBuilder sqlite = new SqliteConnectionStringBuilder();
            sqlite.DataSource = (string)jet["Data Source"];
            sqlite.FailIfMissing = true;
            Sqlite = new SqliteConnection(sqlite.ConnectionString);
            Sqlite.Open();
        }

        public OleDbTransaction BeginTransaction()
        {
            return new OleDbTransaction(Sqlite.BeginTransaction());
        }

        public void Close()
        {
            if (Sqlite != null) Sqlite.Close();
        }

        public void Dispose()
        {
            if (Sqlite != null) Sqlite.Dispose();
            Sqlite = null;
        }
    }

    public class OleDbTransaction
    {
        internal SqliteTransaction Sqlite;

        internal OleDbTransaction(SqliteTransaction sqlite)
        {
            Sqlite = sqlite;
        }

        public void Commit()
        {
            Sqlite.Commit();
        }

        public void Rollback()
        {
            Sqlite.Rollback();
        }
    }

    public class OleDbCommand : IDisposable
    {
        public string CommandText { get; set; }
        public OleDbConnection Connection { get; set; }
        public OleDbTransaction Transaction { get; set; }

        public OleDbCommand(string commandText, OleDbConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        internal SqliteCommand ToSqlite()
        {
            string sql = Regex.Replace(CommandText, @"#(\d{4}/\d{2}/\d{2} \d{2}:\d{2}:\d{2})#", "'$1'");
            return new SqliteCommand(sql, Connection.Sqlite, Transaction == null ? null : Transaction.Sqlite);
        }

        public int ExecuteNonQuery()
        {
            using (SqliteCommand command = ToSqlite())
            {
                try
                {
                    return command.ExecuteNonQuery();
                }
                catch (SqliteException ex)
                {
                    throw new OleDbException(ex);
                }
            }
        }

        public void Dispose()
        {
        }
    }

    public class OleDbDataAdapter : IDisposable
    {
        private OleDbCommand _command;

        public OleDbDataAdapter(OleDbCommand command)
        {
            _command = command;
        }

        /// <summary>
        /// The stub needs the connection to be open already. The real OleDbDataAdapter.Fill opens a
        /// closed connection itself and closes it afterwards.
        /// </summary>
        public int Fill(DataTable table)
        {
            using (SqliteCommand command = _command.ToSqlite())
            using (SqliteDataAdapter adapter = new SqliteDataAdapter(command))
            {
                return adapter.Fill(table);
            }
        }

        public void Dispose()
        {
        }
    }

    public class OleDbException : DbException
    {
        internal OleDbException(Exception inner) : base(inner.Message, inner)
        {
        }
    }
}
