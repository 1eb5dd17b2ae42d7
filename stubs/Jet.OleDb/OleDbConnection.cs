// Stand-in for System.Data.OleDb.OleDbConnection and OleDbTransaction with the Jet OLE DB provider
// (Microsoft.Jet.OLEDB.4.0), which Mono can't run. A database file is a SQLite database opened through
// Microsoft.Data.Sqlite. What Jet does that the callers rely on is kept: the connection string's
// Data Source, "Jet OLEDB:Database Password" and "Mode=Share Exclusive"; the database password kept in
// the file (table MSysDatabase) and checked on open; stored queries (table MSysQueries); Jet's errors.
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using Microsoft.Data.Sqlite;

namespace Jet.OleDb
{
    public sealed class OleDbConnection : DbConnection
    {
        /// <summary>The one provider this stand-in is.</summary>
        internal const string JetProvider = "Microsoft.Jet.OLEDB.4.0";

        private string mConnectionString = string.Empty;
        private string mDataSource = string.Empty;
        private SqliteConnection mSqlite;

        public OleDbConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return mConnectionString; }
            set { mConnectionString = value ?? string.Empty; }
        }

        public override string Database
        {
            get { return string.Empty; }
        }

        public override string DataSource
        {
            get { return mDataSource; }
        }

        public override string ServerVersion
        {
            get { return mSqlite == null ? string.Empty : mSqlite.ServerVersion; }
        }

        public override ConnectionState State
        {
            get { return mSqlite == null ? ConnectionState.Closed : ConnectionState.Open; }
        }

        internal SqliteConnection Sqlite
        {
            get
            {
                if (mSqlite == null)
                {
                    throw new InvalidOperationException("The connection is closed.");
                }
                return mSqlite;
            }
        }

        /// <summary>
        /// Opens the file named by Data Source. It must be there (Jet creates no database on open);
        /// with Mode=Share Exclusive no other connection, of this process or another, opens it until
        /// this one closes; a password set in the file must be the one given.
        /// </summary>
        public override void Open()
        {
            if (mSqlite != null)
            {
                throw new InvalidOperationException("The connection is already open.");
            }

            DbConnectionStringBuilder builder = new DbConnectionStringBuilder { ConnectionString = mConnectionString };
            string provider = GetValue(builder, "Provider");
            if (!string.Equals(provider, JetProvider, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidOperationException(string.Format("The '{0}' provider is not registered on the local machine.", provider));
            }

            string path = GetValue(builder, "Data Source");
            mSqlite = OpenFile(path, GetValue(builder, "Mode").IndexOf("Share Exclusive", StringComparison.OrdinalIgnoreCase) >= 0);
            try
            {
                string password = ReadPassword(mSqlite);
                if (!string.IsNullOrEmpty(password) && password != GetValue(builder, "Jet OLEDB:Database Password"))
                {
                    throw OleDbException.Jet(3031, "Not a valid password.");
                }
            }
            catch (Exception)
            {
                mSqlite.Dispose();
                mSqlite = null;
                throw;
            }
            mDataSource = path;
        }

        public override void Close()
        {
            if (mSqlite != null)
            {
                mSqlite.Dispose();
                mSqlite = null;
            }
        }

        public new OleDbTransaction BeginTransaction()
        {
            return (OleDbTransaction)BeginDbTransaction(IsolationLevel.Unspecified);
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            return new OleDbTransaction(this, Sqlite.BeginTransaction());
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException();
        }

        protected override DbCommand CreateDbCommand()
        {
            return new OleDbCommand(null, this);
        }

        /// <summary>
        /// The "Tables" collection: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE (TABLE, VIEW,
        /// or SYSTEM TABLE for Jet's MSys tables), filtered by the restrictions given in that order.
        /// </summary>
        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            if (!string.Equals(collectionName, "Tables", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException(string.Format("The requested collection ({0}) is not defined.", collectionName));
            }

            DataTable tables = new DataTable("Tables");
            tables.Columns.Add("TABLE_CATALOG", typeof(string));
            tables.Columns.Add("TABLE_SCHEMA", typeof(string));
            tables.Columns.Add("TABLE_NAME", typeof(string));
            tables.Columns.Add("TABLE_TYPE", typeof(string));
            using (SqliteCommand command = Sqlite.CreateCommand())
            {
                command.CommandText = "SELECT name, type FROM sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' ORDER BY name";
                using (SqliteDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        string name = reader.GetString(0);
                        string type = reader.GetString(1) == "view" ? "VIEW" : name.StartsWith("MSys", StringComparison.Ordinal) ? "SYSTEM TABLE" : "TABLE";
                        object[] row = { null, null, name, type };
                        bool fits = true;
                        for (int i = 0; restrictionValues != null && i < restrictionValues.Length && i < row.Length; i++)
                        {
                            fits &= restrictionValues[i] == null || string.Equals(restrictionValues[i], (string)row[i], StringComparison.OrdinalIgnoreCase);
                        }
                        if (fits)
                        {
                            tables.Rows.Add(row);
                        }
                    }
                }
            }
            return tables;
        }

        /// <summary>
        /// Jet keeps no pool of its own here: the SQLite connections are opened without pooling, so
        /// a closed connection lets go of its file at once.
        /// </summary>
        public static void ReleaseObjectPool()
        {
            SqliteConnection.ClearAllPools();
        }

        /// <summary>
        /// The text of the stored query (its parameters written @name, bound in the order they
        /// first appear), as Jet finds a query by name.
        /// </summary>
        internal string GetStoredQuery(string name, OleDbTransaction transaction)
        {
            using (SqliteCommand command = Sqlite.CreateCommand())
            {
                command.Transaction = transaction == null ? null : transaction.Sqlite;
                command.CommandText = "SELECT Sql FROM MSysQueries WHERE Name = @name";
                command.Parameters.AddWithValue("@name", name ?? string.Empty);
                string sql = command.ExecuteScalar() as string;
                if (sql == null)
                {
                    throw OleDbException.Jet(3078, string.Format("The Microsoft Jet database engine cannot find the input table or query '{0}'. Make sure it exists and that its name is spelled correctly.", name));
                }
                return sql;
            }
        }

        /// <summary>
        /// Copies the open database, with its password, into a new compacted file (JRO's
        /// CompactDatabase; the caller gives the destination the source's password).
        /// </summary>
        internal void CompactInto(string destinationConnectionString)
        {
            DbConnectionStringBuilder builder = new DbConnectionStringBuilder { ConnectionString = destinationConnectionString };
            string path = GetValue(builder, "Data Source");
            if (File.Exists(path))
            {
                throw OleDbException.Jet(3204, "Database already exists.");
            }

            using (SqliteCommand command = Sqlite.CreateCommand())
            {
                command.CommandText = "VACUUM INTO @path";
                command.Parameters.AddWithValue("@path", path);
                Execute(command);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
            }
            base.Dispose(disposing);
        }

        private static string GetValue(DbConnectionStringBuilder builder, string key)
        {
            object value;
            return builder.TryGetValue(key, out value) ? Convert.ToString(value) : string.Empty;
        }

        private static SqliteConnection OpenFile(string path, bool exclusive)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
            {
                throw OleDbException.Jet(3024, string.Format("Could not find file '{0}'.", path));
            }

            SqliteConnectionStringBuilder builder = new SqliteConnectionStringBuilder
            {
                DataSource = path,
                Mode = SqliteOpenMode.ReadWrite,
                Pooling = false,
                DefaultTimeout = 1
            };
            SqliteConnection connection = new SqliteConnection(builder.ToString());
            try
            {
                connection.Open();
                // An exclusive connection takes the file's write lock at once and keeps it until it
                // closes; any other connection then finds the file busy. One statement a command,
                // so that each one's error comes out.
                string[] statements = exclusive
                    ? new[] { "PRAGMA locking_mode = EXCLUSIVE", "BEGIN EXCLUSIVE", "COMMIT" }
                    : new[] { "SELECT count(*) FROM sqlite_master" };
                foreach (string statement in statements)
                {
                    using (SqliteCommand command = connection.CreateCommand())
                    {
                        command.CommandText = statement;
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqliteException ex)
            {
                connection.Dispose();
                if (ex.SqliteErrorCode == 5 || ex.SqliteErrorCode == 6)
                {
                    throw OleDbException.Jet(3045, string.Format("Could not use '{0}'; file already in use.", path));
                }
                if (ex.SqliteErrorCode == 26)
                {
                    throw OleDbException.Jet(3343, string.Format("Unrecognized database format '{0}'.", path));
                }
                throw OleDbException.From(ex);
            }
            return connection;
        }

        /// <summary>The password kept in the file, null when it has none.</summary>
        private static string ReadPassword(SqliteConnection connection)
        {
            using (SqliteCommand command = connection.CreateCommand())
            {
                command.CommandText = "SELECT count(*) FROM sqlite_master WHERE type = 'table' AND name = 'MSysDatabase'";
                if (Convert.ToInt64(Execute(command)) == 0)
                {
                    return null;
                }
                command.CommandText = "SELECT Password FROM MSysDatabase";
                return Execute(command) as string;
            }
        }

        private static object Execute(SqliteCommand command)
        {
            try
            {
                return command.ExecuteScalar();
            }
            catch (SqliteException ex)
            {
                throw OleDbException.From(ex);
            }
        }
    }

    public sealed class OleDbTransaction : DbTransaction
    {
        private readonly OleDbConnection mConnection;

        internal OleDbTransaction(OleDbConnection connection, SqliteTransaction transaction)
        {
            mConnection = connection;
            Sqlite = transaction;
        }

        internal SqliteTransaction Sqlite { get; private set; }

        protected override DbConnection DbConnection
        {
            get { return mConnection; }
        }

        public override IsolationLevel IsolationLevel
        {
            get { return Sqlite.IsolationLevel; }
        }

        public override void Commit()
        {
            Sqlite.Commit();
        }

        public override void Rollback()
        {
            Sqlite.Rollback();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Sqlite.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
