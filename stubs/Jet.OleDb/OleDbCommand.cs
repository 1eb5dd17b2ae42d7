// Stand-in for System.Data.OleDb.OleDbCommand, OleDbParameter, OleDbParameterCollection, OleDbType and
// OleDbDataAdapter with the Jet OLE DB provider. Parameters are bound by position, as OLE DB does: the
// n-th parameter added fills the n-th @name of a stored query. Jet SQL is handed to SQLite as far as
// the callers' SQL needs: brackets are SQLite's too; a "double-quoted" string is a Jet text literal.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Text;
using Microsoft.Data.Sqlite;

namespace Jet.OleDb
{
    public sealed class OleDbCommand : DbCommand
    {
        private readonly OleDbParameterCollection mParameters = new OleDbParameterCollection();

        public OleDbCommand()
        {
            CommandType = CommandType.Text;
        }

        public OleDbCommand(string cmdText, OleDbConnection connection)
            : this(cmdText, connection, null)
        {
        }

        public OleDbCommand(string cmdText, OleDbConnection connection, OleDbTransaction transaction)
            : this()
        {
            CommandText = cmdText;
            Connection = connection;
            Transaction = transaction;
        }

        public override string CommandText { get; set; }

        public override int CommandTimeout { get; set; }

        public override CommandType CommandType { get; set; }

        public override bool DesignTimeVisible { get; set; }

        public override UpdateRowSource UpdatedRowSource { get; set; }

        public new OleDbConnection Connection { get; set; }

        protected override DbConnection DbConnection
        {
            get { return Connection; }
            set { Connection = (OleDbConnection)value; }
        }

        public new OleDbParameterCollection Parameters
        {
            get { return mParameters; }
        }

        protected override DbParameterCollection DbParameterCollection
        {
            get { return mParameters; }
        }

        public new OleDbTransaction Transaction { get; set; }

        protected override DbTransaction DbTransaction
        {
            get { return Transaction; }
            set { Transaction = (OleDbTransaction)value; }
        }

        public override void Cancel()
        {
        }

        public override void Prepare()
        {
        }

        protected override DbParameter CreateDbParameter()
        {
            return new OleDbParameter();
        }

        public new OleDbDataReader ExecuteReader()
        {
            return (OleDbDataReader)ExecuteDbDataReader(CommandBehavior.Default);
        }

        /// <summary>
        /// The reader owns the SQLite command it runs on, so it stays readable after this command
        /// is disposed, as an OLE DB reader does.
        /// </summary>
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            SqliteCommand command = CreateSqliteCommand();
            try
            {
                return new OleDbDataReader(command.ExecuteReader(behavior), command);
            }
            catch (SqliteException ex)
            {
                command.Dispose();
                throw OleDbException.From(ex);
            }
        }

        public override int ExecuteNonQuery()
        {
            using (SqliteCommand command = CreateSqliteCommand())
            {
                try
                {
                    return command.ExecuteNonQuery();
                }
                catch (SqliteException ex)
                {
                    throw OleDbException.From(ex);
                }
            }
        }

        public override object ExecuteScalar()
        {
            using (OleDbDataReader reader = ExecuteReader())
            {
                return reader.Read() ? reader.GetValue(0) : null;
            }
        }

        private SqliteCommand CreateSqliteCommand()
        {
            if (Connection == null || Connection.State != ConnectionState.Open)
            {
                throw new InvalidOperationException("The command requires an open and available Connection.");
            }

            string sql = CommandType == CommandType.StoredProcedure ? Connection.GetStoredQuery(CommandText, Transaction) : CommandText;
            List<string> names = new List<string>();
            SqliteCommand command = Connection.Sqlite.CreateCommand();
            command.CommandText = ToSqlite(sql ?? string.Empty, names);
            command.Transaction = Transaction == null ? null : Transaction.Sqlite;
            if (names.Count > mParameters.Count)
            {
                command.Dispose();
                throw OleDbException.Jet(3061, "No value given for one or more required parameters.");
            }
            for (int i = 0; i < names.Count; i++)
            {
                object value = mParameters[i].Value;
                if (value is Enum)
                {
                    value = Convert.ChangeType(value, Enum.GetUnderlyingType(value.GetType()));
                }
                command.Parameters.AddWithValue(names[i], value ?? DBNull.Value);
            }
            return command;
        }

        /// <summary>
        /// Jet SQL to SQLite: each @name is a parameter; a "double-quoted" Jet literal becomes a
        /// 'single-quoted' one.
        /// </summary>
        private static string ToSqlite(string sql, List<string> names)
        {
            StringBuilder result = new StringBuilder(sql.Length);
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '"')
                {
                    int end = sql.IndexOf('"', i + 1);
                    end = end < 0 ? sql.Length : end;
                    result.Append('\'').Append(sql.Substring(i + 1, end - i - 1).Replace("'", "''")).Append('\'');
                    i = end;
                }
                else if (c == '@')
                {
                    int end = i + 1;
                    while (end < sql.Length && (char.IsLetterOrDigit(sql[end]) || sql[end] == '_'))
                    {
                        end++;
                    }
                    string name = sql.Substring(i, end - i);
                    names.Add(name);
                    result.Append(name);
                    i = end - 1;
                }
                else
                {
                    result.Append(c);
                }
            }
            return result.ToString();
        }
    }

    /// <summary>The OLE DB types the callers name.</summary>
    public enum OleDbType
    {
        Integer = 3
    }

    public sealed class OleDbParameter : DbParameter
    {
        public OleDbParameter()
        {
            Direction = ParameterDirection.Input;
            SourceColumn = string.Empty;
            SourceVersion = DataRowVersion.Current;
        }

        public OleDbParameter(string name, object value)
            : this()
        {
            ParameterName = name;
            Value = value;
        }

        public OleDbParameter(string name, OleDbType dataType)
            : this()
        {
            ParameterName = name;
            OleDbType = dataType;
        }

        public OleDbType OleDbType { get; set; }

        public override DbType DbType { get; set; }

        public override ParameterDirection Direction { get; set; }

        public override bool IsNullable { get; set; }

        public override string ParameterName { get; set; }

        public override int Size { get; set; }

        public override string SourceColumn { get; set; }

        public override bool SourceColumnNullMapping { get; set; }

        public override DataRowVersion SourceVersion { get; set; }

        public override object Value { get; set; }

        public override void ResetDbType()
        {
            DbType = DbType.Object;
        }
    }

    public sealed class OleDbParameterCollection : DbParameterCollection
    {
        private readonly List<OleDbParameter> mItems = new List<OleDbParameter>();

        public override int Count
        {
            get { return mItems.Count; }
        }

        public override object SyncRoot
        {
            get { return mItems; }
        }

        public new OleDbParameter this[int index]
        {
            get { return mItems[index]; }
        }

        public OleDbParameter Add(OleDbParameter value)
        {
            mItems.Add(value);
            return value;
        }

        public OleDbParameter Add(string parameterName, OleDbType oleDbType)
        {
            return Add(new OleDbParameter(parameterName, oleDbType));
        }

        public override int Add(object value)
        {
            Add((OleDbParameter)value);
            return mItems.Count - 1;
        }

        public override void AddRange(Array values)
        {
            foreach (object value in values)
            {
                Add(value);
            }
        }

        public override void Clear()
        {
            mItems.Clear();
        }

        public override bool Contains(object value)
        {
            return mItems.Contains(value as OleDbParameter);
        }

        public override bool Contains(string value)
        {
            return IndexOf(value) >= 0;
        }

        public override void CopyTo(Array array, int index)
        {
            ((ICollection)mItems).CopyTo(array, index);
        }

        public override IEnumerator GetEnumerator()
        {
            return mItems.GetEnumerator();
        }

        public override int IndexOf(object value)
        {
            return mItems.IndexOf(value as OleDbParameter);
        }

        public override int IndexOf(string parameterName)
        {
            return mItems.FindIndex(p => p.ParameterName == parameterName);
        }

        public override void Insert(int index, object value)
        {
            mItems.Insert(index, (OleDbParameter)value);
        }

        public override void Remove(object value)
        {
            mItems.Remove(value as OleDbParameter);
        }

        public override void RemoveAt(int index)
        {
            mItems.RemoveAt(index);
        }

        public override void RemoveAt(string parameterName)
        {
            mItems.RemoveAt(IndexOf(parameterName));
        }

        protected override DbParameter GetParameter(int index)
        {
            return mItems[index];
        }

        protected override DbParameter GetParameter(string parameterName)
        {
            return mItems[IndexOf(parameterName)];
        }

        protected override void SetParameter(int index, DbParameter value)
        {
            mItems[index] = (OleDbParameter)value;
        }

        protected override void SetParameter(string parameterName, DbParameter value)
        {
            mItems[IndexOf(parameterName)] = (OleDbParameter)value;
        }
    }

    public sealed class OleDbDataAdapter : DbDataAdapter
    {
        public OleDbDataAdapter(OleDbCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }
    }
}
