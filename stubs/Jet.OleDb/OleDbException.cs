// Stand-in for System.Data.OleDb.OleDbException, OleDbError and OleDbErrorCollection as the Jet OLE DB
// provider raises them: Jet's errors carry the Jet error number as their SQLState (3031 "Not a valid
// password.", 3024, 3045, 3078, 3204, 3343); an error of the SQLite engine underneath keeps its own
// message and code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using Microsoft.Data.Sqlite;

namespace Jet.OleDb
{
    public sealed class OleDbException : DbException
    {
        private const string JetSource = "Microsoft JET Database Engine";

        // E_FAIL, the HRESULT the provider reports with every Jet error.
        private const int E_FAIL = unchecked((int)0x80004005);

        private readonly OleDbErrorCollection mErrors;

        private OleDbException(OleDbError error, Exception inner)
            : base(error.Message, inner)
        {
            HResult = E_FAIL;
            mErrors = new OleDbErrorCollection(error);
        }

        public OleDbErrorCollection Errors
        {
            get { return mErrors; }
        }

        public override string Source
        {
            get { return JetSource; }
        }

        internal static OleDbException Jet(int number, string message)
        {
            return new OleDbException(new OleDbError(message, number, JetSource, number.ToString()), null);
        }

        internal static OleDbException From(SqliteException ex)
        {
            return new OleDbException(new OleDbError(ex.Message, ex.SqliteErrorCode, JetSource, "HY000"), ex);
        }
    }

    public sealed class OleDbError
    {
        internal OleDbError(string message, int nativeError, string source, string sqlState)
        {
            Message = message;
            NativeError = nativeError;
            Source = source;
            SQLState = sqlState;
        }

        public string Message { get; private set; }

        public int NativeError { get; private set; }

        public string Source { get; private set; }

        public string SQLState { get; private set; }
    }

    public sealed class OleDbErrorCollection : ICollection
    {
        private readonly List<OleDbError> mErrors = new List<OleDbError>();

        internal OleDbErrorCollection(OleDbError error)
        {
            mErrors.Add(error);
        }

        public int Count
        {
            get { return mErrors.Count; }
        }

        public OleDbError this[int index]
        {
            get { return mErrors[index]; }
        }

        bool ICollection.IsSynchronized
        {
            get { return false; }
        }

        object ICollection.SyncRoot
        {
            get { return this; }
        }

        public void CopyTo(Array array, int index)
        {
            ((ICollection)mErrors).CopyTo(array, index);
        }

        public IEnumerator GetEnumerator()
        {
            return mErrors.GetEnumerator();
        }
    }
}
