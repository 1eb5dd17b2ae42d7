/*
 * Reports on two Jet database templates: one found through the install path read from REG_KEY in
 * the local-machine registry, the other at Database\empty.mdb relative to the current directory.
 * OnCollect resolves each path and hands it to CheckDatabase, which reports file size and write
 * time, opens an OLE DB connection, and reports its status and the minAppVersion from
 * qryStorageInfo. The mConnection field is shared by InitConnection, GetMinAppVersion and
 * CloseConnection, which run in that order inside each CheckDatabase call.
 */
#region Using Directives

using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Text;
using Microsoft.Win32;

#endregion

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
	public class DefaultStorageInformationCollector : AbstractCollector
	{
        /// <summary>
        /// Subkey under HKEY_LOCAL_MACHINE whose "Path" value holds the install directory.
        /// </summary>
        const string REG_KEY = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio";

		#region Fields
		/// <summary>
		/// Current connection. InitConnection sets it and CloseConnection clears it to null.
		/// </summary>
		OleDbConnection mConnection;
		#endregion Fields

		#region Ctor

		public DefaultStorageInformationCollector() : base("Storage Template Information")
		{
		}

		#endregion // Ctor

        #region Methods

        /// <summary>
        /// Walks install dir, then Studio, then Database, then empty.mdb, and stops at the first
        /// missing piece. It reports that piece through Verify and returns String.Empty, which
        /// CheckDatabase treats as "skip".
        /// </summary>
        string GetDefaultDatabasePath()
        {
            // Studio installed?
            string studioDir = String.Empty;
            // Registry failures, including a non-string value breaking the cast, are swallowed.
            // studioDir stays empty and the next check reports it.
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey(REG_KEY);
                if (key != null)
                {
                    studioDir = (String)key.GetValue("Path");
                }
            }
            catch
            {
            }
            // Verify reports only when its rule holds and returns that rule, so each check both
            // logs and exits.
            if (Verify(String.IsNullOrEmpty(studioDir), "Studio not installed.", "Studio path cannot be found in registry."))
            {
                return String.Empty;
            }
            // Install directory exists?
            if (Verify(!Directory.Exists(studioDir), "Default Storage Template cannot be found.", studioDir+" directory does not exist."))
            {
                return String.Empty;
            }

            string path = Path.Combine(studioDir, "Studio");
            if (Verify(!Directory.Exists(path), "Default Storage Template cannot be found.", path + " directory does not exist."))
            {
                return String.Empty;
            }
            // Template directory exists?
            path = Path.Combine(path, "Database");
            if (Verify(!Directory.Exists(path), "Default Storage Template cannot be found.", path + " directory does not exist."))
            {
                return String.Empty;
            }
            // Template file exists?
            path = Path.Combine(path, "empty.mdb");
            if (Verify(!File.Exists(path), "Default Storage Template cannot be found.", path + " file does not exist."))
            {
                return String.Empty;
            }
            return path;
        }

        /// <summary>
        /// Relative path, so it resolves against the process's current directory, not the install
        /// directory.
        /// </summary>
        string GetTestDatabasePath()
        {
            // Template exists?
            string path = Path.Combine("Database", "empty.mdb");
            if (Verify(!File.Exists(path), "Test Storage Template cannot be found.", path + " file does not exist."))
            {
                return String.Empty;
            }
            return path;
        }

        /// <summary>
        /// Empty path means the lookup already reported why. Every item title starts with prefix,
        /// so the two templates stay apart.
        /// </summary>
        void CheckDatabase(string path, string prefix)
        {
            if (String.IsNullOrEmpty(path))
            {
                return;
            }

            FileInfo file = new FileInfo(path);
            Report(prefix + " size", file.Length.ToString());
            Report(prefix + " last modified", file.LastWriteTime.ToString());
                        
            try
            {
                // No password is passed, so InitConnection falls back to its fixed default.
                InitConnection(path, null);
                Report(prefix + " connection", IsDBConnected() ? "Valid" : "Invalid");
                Report(prefix + " min app version", GetMinAppVersion());
            }
            catch (OleDbException ex)
            {
                Report(prefix + " OleDbException", ex.ToString());
                // Prints the code in decimal and hex; an ErrorCode of 255 gives "255 (0xFF)".
                Report(prefix + " OleDbException ErrorCode", String.Format("{0} (0x{0:X})", ex.ErrorCode));
                foreach (OleDbError err in ex.Errors)
                {
                    Report(prefix + " OleDbError Message", err.Message);
                    Report(prefix + " OleDbError Native Error", String.Format("{0} (0x{0:X})", err.NativeError));
                    Report(prefix + " OleDbError Source", err.Source);
                    Report(prefix + " OleDbError SQL State", err.SQLState);
                }
            }
            catch (Exception ex)
            {
                Report(prefix + " Exception", ex.ToString());
            }
            finally
            {
                // Runs after success or any failure, so no connection is left open before the next
                // template.
                CloseConnection();
            }
        }


		protected override void OnCollect()
		{
            CheckDatabase(GetDefaultDatabasePath(), "Default Storage Template");
            CheckDatabase(GetTestDatabasePath(), "Test Storage Template");
		}

		#region DB connection

		private void InitConnection(string path, string password)
		{
			CloseConnection();
			
			if (String.IsNullOrEmpty(path))
				throw new ArgumentNullException("path");

			if (String.IsNullOrEmpty(password))
				password = "*_*_*";

			StringBuilder builder = new StringBuilder();
			builder.Append(@"Provider=Microsoft.Jet.OLEDB.4.0;");
			builder.Append(@"OLE DB Services=-4;");
			builder.AppendFormat("Data Source={0};", path);
			builder.AppendFormat("Jet OLEDB:Database Password={0}", password);

			// After a successful CloseConnection the field is null, so a new connection is built
			// and opened for path.
			if (mConnection == null || mConnection.State != ConnectionState.Open)
			{
				mConnection = new OleDbConnection(builder.ToString());
				mConnection.Open();
			}
		}

		/// <summary>
		/// Anything but a non-null connection in the Open state counts as not connected.
		/// </summary>
		private bool IsDBConnected()
		{
			if (mConnection == null)
				return false;

			if (mConnection.State == ConnectionState.Open)
				return true;

			return false;
		}

		/// <summary>
		/// A DBNull field becomes String.Empty instead of making GetString throw.
		/// </summary>
		static string GetDbString(OleDbDataReader reader, string fieldName)
		{
			if (!reader.IsDBNull(reader.GetOrdinal(fieldName)))
				return reader.GetString(reader.GetOrdinal(fieldName));

			return String.Empty;
		}

		/// <summary>
		/// Returns explanatory text instead of throwing when no connection is open. Otherwise it
		/// reads minAppVersion from the first row only; an empty result leaves String.Empty.
		/// </summary>
		string GetMinAppVersion()
		{
			if (mConnection == null)
				return "connection is null";

			if (mConnection.State != ConnectionState.Open)
				return "connection is not opened";

			string result = String.Empty;

			OleDbTransaction tx = mConnection.BeginTransaction();
			// The command is given the pending transaction, which OleDbCommand requires on a
			// connection that has one.
			OleDbCommand c = new OleDbCommand("qryStorageInfo", mConnection, tx);
			c.CommandType = CommandType.StoredProcedure;
			
			OleDbDataReader reader = c.ExecuteReader();
			if (reader.Read())
			{
				result = GetDbString(reader, "minAppVersion");
			}

			reader.Dispose();
			tx.Commit();
			tx = null;

			return result;
		}

		/// <summary>
		/// Returns at once when nothing is open. Exceptions while closing are discarded, so this
		/// can run in a finally block without replacing the original error.
		/// </summary>
		private void CloseConnection()
		{
			try
			{
				if (mConnection == null)
					return;

				mConnection.Close();
				mConnection.Dispose();
				mConnection = null;
				OleDbConnection.ReleaseObjectPool();
				GC.Collect();
			}
			catch (Exception)
			{
			}
		}
		#endregion // DB connection

        #endregion // Methods
	}
}
