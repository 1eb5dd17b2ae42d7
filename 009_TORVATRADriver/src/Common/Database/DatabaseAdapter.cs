using System;
using System.Data;
using System.Data.OleDb;
using System.Data.Common;

namespace TORVATRA.Driver.Common.Database
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class DatabaseAdapter : IDisposable
    {
        /// <summary>
        /// The path is wrapped in quotes so paths with spaces work; OLE DB Services=-4 turns off
        /// connection pooling.
        /// </summary>
        private const string CONNECTION_STRING = @"Provider=Microsoft.Jet.OLEDB.4.0;OLE DB Services=-4; Data Source=""{0}""";
        private const string CONNECTION_STRING_WITH_PASSWORD = @"Provider=Microsoft.Jet.OLEDB.4.0;OLE DB Services=-4; Data Source=""{0}"";Jet OLEDB:Database Password={1}";
     
        private OleDbConnection _connection;

        /// <summary>
        /// Gets the connection.
        /// </summary>
        /// <value>The connection.</value>
        public OleDbConnection Connection
        {
            get { return _connection; }
        }

        /// <summary>
        /// Opens a connection to the database with the specified password.
        /// </summary>
        public void InitConnection(string path, string password)
        {
			CloseConnection();
			
            if (string.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            if (string.IsNullOrEmpty(password))
            {
                // This does not return, so a password-less connection is opened and then replaced
                // by one using an empty password.
                InitConnection(path);
            }
            
            // The password is formatted straight into the connection string.
            string connectionString = string.Format(CONNECTION_STRING_WITH_PASSWORD,path, password);

            CreateConnection(connectionString);    
        }

        /// <summary>
        /// Opens a connection to the database.
        /// </summary>
		public void InitConnection(string path)
		{
			CloseConnection();
			
			if (string.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            string connectionString = string.Format(CONNECTION_STRING,path);

		    CreateConnection(connectionString);			
		}

        private void CreateConnection(string connectionString)
        {
            // A connection that is already open is kept, and the new connection string is ignored.
            if (_connection == null || _connection.State != ConnectionState.Open)
            {
                _connection = new OleDbConnection(connectionString);
                _connection.Open();
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // A forced collection helps the Jet provider let go of its handles and file locks.
            GC.Collect();
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                CloseConnection();
            }
        }
		
		/// <summary>
		/// Close and Dispose errors are swallowed so that the field is always cleared.
		/// </summary>
		private void CloseConnection()
	    {	
		    if (_connection != null)
            {
                try
                {
                    _connection.Close();
                }
                catch { }
                try
                {
                    _connection.Dispose();
                }
                catch { }
                finally
                {
                    _connection = null;

                    // ReleaseObjectPool and a full collection free pooled OLE DB resources so the
                    // database file is not left locked.
                    OleDbConnection.ReleaseObjectPool();
                    GC.Collect();
                }
            }
		}
    }
}
