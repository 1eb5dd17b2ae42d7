// Stand-in for System.Data.OleDb.OleDbDataReader with the Jet OLE DB provider. SQLite keeps no column
// types of its own, so each value is handed out as the Jet type its column was declared with (LONG
// or INTEGER an Int32, BYTE a Byte, BIT a Boolean, TEXT or MEMO a String); a computed column (MAX(id)) takes the type of its value, an integer being a Long
// (Int32). The typed getters cast as OLE DB's do: GetInt32 of a Byte column throws.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using Microsoft.Data.Sqlite;

namespace Jet.OleDb
{
    public sealed class OleDbDataReader : DbDataReader
    {
        private static readonly Dictionary<string, Type> JetTypes = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase)
        {
            { "INTEGER", typeof(int) }, { "LONG", typeof(int) }, { "BYTE", typeof(byte) }, { "BIT", typeof(bool) },
            { "TEXT", typeof(string) }, { "MEMO", typeof(string) }
        };

        private readonly DbDataReader mReader;
        private readonly SqliteDataReader mSqlite;
        private readonly IDisposable mCommand;

        /// <summary>
        /// Reads the rows of a SQLite command (which the reader disposes when it closes) or of a
        /// rowset already in memory (the enumerator's).
        /// </summary>
        internal OleDbDataReader(DbDataReader reader, IDisposable command)
        {
            mReader = reader;
            mSqlite = reader as SqliteDataReader;
            mCommand = command;
        }

        public override int Depth
        {
            get { return 0; }
        }

        public override int FieldCount
        {
            get { return mReader.FieldCount; }
        }

        public override bool HasRows
        {
            get { return mReader.HasRows; }
        }

        public override bool IsClosed
        {
            get { return mReader.IsClosed; }
        }

        public override int RecordsAffected
        {
            get { return mReader.RecordsAffected; }
        }

        public override object this[int ordinal]
        {
            get { return GetValue(ordinal); }
        }

        public override object this[string name]
        {
            get { return GetValue(GetOrdinal(name)); }
        }

        public override bool Read()
        {
            return mReader.Read();
        }

        public override bool NextResult()
        {
            return mReader.NextResult();
        }

        public override void Close()
        {
            mReader.Close();
            if (mCommand != null)
            {
                mCommand.Dispose();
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

        public override DataTable GetSchemaTable()
        {
            return mReader.GetSchemaTable();
        }

        public override string GetName(int ordinal)
        {
            return mReader.GetName(ordinal);
        }

        public override int GetOrdinal(string name)
        {
            return mReader.GetOrdinal(name);
        }

        public override string GetDataTypeName(int ordinal)
        {
            return mReader.GetDataTypeName(ordinal);
        }

        public override Type GetFieldType(int ordinal)
        {
            if (mSqlite == null)
            {
                return mReader.GetFieldType(ordinal);
            }
            Type type;
            return JetTypes.TryGetValue(mSqlite.GetDataTypeName(ordinal).Split('(')[0].Trim(), out type) ? type : typeof(byte[]);
        }

        public override object GetValue(int ordinal)
        {
            object value = mReader.GetValue(ordinal);
            if (mSqlite == null || value == DBNull.Value)
            {
                return value;
            }

            Type type = GetFieldType(ordinal);
            if (type == typeof(bool))
            {
                return Convert.ToInt64(value, CultureInfo.InvariantCulture) != 0;
            }
            if (type == typeof(byte[]))
            {
                return value;
            }
            return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }

        public override int GetValues(object[] values)
        {
            int count = Math.Min(values.Length, FieldCount);
            for (int i = 0; i < count; i++)
            {
                values[i] = GetValue(i);
            }
            return count;
        }

        public override bool IsDBNull(int ordinal)
        {
            return mReader.IsDBNull(ordinal);
        }

        public override bool GetBoolean(int ordinal)
        {
            return (bool)GetValue(ordinal);
        }

        public override byte GetByte(int ordinal)
        {
            return (byte)GetValue(ordinal);
        }

        public override char GetChar(int ordinal)
        {
            return (char)GetValue(ordinal);
        }

        public override DateTime GetDateTime(int ordinal)
        {
            return (DateTime)GetValue(ordinal);
        }

        public override decimal GetDecimal(int ordinal)
        {
            return (decimal)GetValue(ordinal);
        }

        public override double GetDouble(int ordinal)
        {
            return (double)GetValue(ordinal);
        }

        public override float GetFloat(int ordinal)
        {
            return (float)GetValue(ordinal);
        }

        public override Guid GetGuid(int ordinal)
        {
            return (Guid)GetValue(ordinal);
        }

        public override short GetInt16(int ordinal)
        {
            return (short)GetValue(ordinal);
        }

        public override int GetInt32(int ordinal)
        {
            return (int)GetValue(ordinal);
        }

        public override long GetInt64(int ordinal)
        {
            return (long)GetValue(ordinal);
        }

        public override string GetString(int ordinal)
        {
            return (string)GetValue(ordinal);
        }

        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length)
        {
            return mReader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        }

        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length)
        {
            return mReader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        }

        public override IEnumerator GetEnumerator()
        {
            return new DbEnumerator(this);
        }
    }
}
