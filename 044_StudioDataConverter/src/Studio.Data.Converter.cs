/*
 * Copies and updates data from one password-protected Jet database into another, driven by an XML
 * rule document. DBConverter parses the version, tables, copy and update sections into DBCopyRule
 * and DBUpdateRule objects, each holding an ordered list of DBField mappings. Convert opens both
 * files through DBAdapter and checks the minAppVersion stored in each database's tblStorageInfo
 * against the versions in the rules. It then selects every row of each rule's source table and has
 * the rule build one INSERT or UPDATE statement per row, which it runs on the destination.
 * Progress lines, the generated SQL and errors are reported through the ReportMessage event, and
 * most failures come back as false or skipped rows rather than as exceptions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using System.Reflection;
using System.IO;
using System.Security.Cryptography;
using System.Globalization;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace Studio.Data.Converter
{
    /// <summary>
    /// Wraps one OLE DB connection to a Jet database file and at most one pending transaction on
    /// it. The path and password given at construction are reused by every InitConnection call, and
    /// Dispose closes the connection.
    /// </summary>
    public class DBAdapter : IDisposable
    {
        /// <summary>
        /// Null until InitConnection succeeds, and null again after CloseConnection. The query
        /// methods use it directly, so InitConnection must run before them.
        /// </summary>
        private OleDbConnection mConnection;
        /// <summary>
        /// Backing store for CurrentTransaction; null means no transaction is pending.
        /// </summary>
        private OleDbTransaction mTransaction;
        private String mDBPath;
        private String mDBPassword;

        /// <summary>
        /// Assigning a value disposes whatever transaction was held before. EndTransaction and
        /// RollbackTransaction therefore release the finished transaction just by setting null.
        /// Errors from that disposal are swallowed, and the finally block stores the new value
        /// regardless.
        /// </summary>
        private OleDbTransaction CurrentTransaction
        {
            get { return mTransaction; }
            set
            {
                try
                {
                    if (mTransaction != null)
                    {
                        mTransaction.Dispose();
                        mTransaction = null;
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    mTransaction = value;
                }
            }
        }

        /// <summary>
        /// Only stores the settings; no connection is opened until InitConnection is called.
        /// </summary>
        public DBAdapter(String dbPath, String password)
        {
            mDBPath = dbPath;
            mDBPassword = password;
        }

        public void InitConnection()
        {
            InitConnection(mDBPath, mDBPassword);
        }

        /// <summary>
        /// Any existing connection is closed first, so a second call yields a fresh connection
        /// rather than reusing the old one.
        /// </summary>
        private void InitConnection(String path, String password)
        {
            //close first old connection
            CloseConnection(false);
            // This check runs after the close, so an empty path leaves the adapter disconnected
            // and then throws.
            if (String.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            //Pass temp password
            if (String.IsNullOrEmpty(password))
            {
                password = "*_*_*";
            }

            //Format request string
            StringBuilder sb = new StringBuilder();
            // Example: path C:\data\a.mdb with password pw gives
            // Provider=Microsoft.Jet.OLEDB.4.0;OLE DB Services=-4;Data Source=C:\data\a.mdb;Jet
            // OLEDB:Database Password=pw.
            sb.Append("Provider=Microsoft.Jet.OLEDB.4.0;");
            sb.Append("OLE DB Services=-4;");
            sb.AppendFormat("Data Source={0};", path);
            sb.AppendFormat("Jet OLEDB:Database Password={0}", password);

            //open connection
            if (mConnection == null || mConnection.State != ConnectionState.Open)
            {
                mConnection = new OleDbConnection(sb.ToString()); //create connection for certain password
                mConnection.Open();
            }
        }

        /// <summary>
        /// Returns true only for an existing connection whose State is Open; it sends nothing to
        /// the database.
        /// </summary>
        public bool IsDBConnected()
        {
            if (mConnection == null)
            {
                return false;
            }

            if (mConnection.State == ConnectionState.Open)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Destroys the connection to the database specified when this object has been created
        /// </summary>
        public void CloseConnection(bool compact)
        {
            try
            {
                if (mConnection == null)
                {
                    return;
                }

                mConnection.Close();
                mConnection.Dispose();
                mConnection = null;

                //refresh the pool
                OleDbConnection.ReleaseObjectPool();
                GC.Collect();
            }
            catch (Exception)
            {
            }
        }

        private bool CompareVersionStrings(String version1, String version2)
        {
            if (String.IsNullOrEmpty(version1))
            {
                return false;
            }

            if (String.IsNullOrEmpty(version2))
            {
                return false;
            }

            Version loadedVersion = new Version(version1);
            Version currentVersion = new Version(version2);

            return loadedVersion <= currentVersion;
        }

        /// <summary>
        /// Used when perform many transactions. Indicates, that transaction
        /// has been started.
        /// </summary>
        public void BeginTransaction()
        {
            if (mConnection != null)
            {
                if (mConnection.State != ConnectionState.Open)
                    mConnection.Open();
            }
            else
            {
                throw new ArgumentNullException("mConnection");
            }

            if (CurrentTransaction == null)
            {
                CurrentTransaction = mConnection.BeginTransaction();
            }
        }

        /// <summary>
        /// Used when perform many transactions. Indicates, that transaction
        /// has been finished.
        /// </summary>
        public void EndTransaction()
        {
            if (CurrentTransaction != null)
            {
                CurrentTransaction.Commit();
                CurrentTransaction = null;
            }
        }

        /// <summary>
        /// Works like EndTransaction but rolls back instead of committing; it does nothing when no
        /// transaction is pending.
        /// </summary>
        public void RollbackTransaction()
        {
            if (CurrentTransaction != null)
            {
                CurrentTransaction.Rollback();
                CurrentTransaction = null;
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Closes the connection through Dispose(true). Further calls do nothing more, because
        /// CloseConnection returns early once the connection is gone.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// A false disposing flag does nothing; only the explicit dispose path closes the
        /// connection.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                //close connection in case it is still open
                CloseConnection(true);
            }
        }

        #endregion

        /// <summary>
        /// Executes the nonquery in DB synchronously
        /// </summary>
        /// <param name="query">the query to execute</param>
        /// <returns>Number of affected rows</returns>
        /// <exception cref="OleDbException">Raised when the DB encounters an error</exception>
        public int ExecuteNonQuery(String query)
        {
            int rowsAffected = 0;

            if (String.IsNullOrEmpty(query)) return rowsAffected; //must pass through request string


            OleDbCommand command = null;
            try
            {
                command = new OleDbCommand(query, mConnection); //returns very fast
                if (command == null)
                    return rowsAffected;
                rowsAffected = command.ExecuteNonQuery();
            }
            finally
            {
                if (command != null)
                    command.Dispose();
            }

            return rowsAffected;
        }

        /// <summary>
        /// Fills the given DataSet, or a new one when null is passed, with every row of the named
        /// table into a DataTable of the same name. Calls with different tables therefore
        /// accumulate in one DataSet. An empty table name returns the set unchanged.
        /// </summary>
        public DataSet SelectAllQuery(DataSet result, String table)
        {
            if (result == null)
                result = new DataSet();

            if (String.IsNullOrEmpty(table)) return result; //must pass through request string

            OleDbCommand command = null;
            OleDbDataAdapter dataAdapter = null;
            try
            {
                // The table name is placed in the SQL text as is; for example, tblStorageInfo
                // gives SELECT * FROM tblStorageInfo.
                command = new OleDbCommand(String.Format("SELECT * FROM {0}", table), mConnection); //returns very fast
                if (command == null)
                    return result;
                dataAdapter = new OleDbDataAdapter(command);
                // DbDataAdapter.Fill opens a closed connection itself and restores its state
                // afterwards; on an open connection it just reads.
                dataAdapter.Fill(result, table);
            }
            finally
            {
                // The adapter is disposed before the command it wraps.
                if (dataAdapter != null)
                    dataAdapter.Dispose();
                if (command != null)
                    command.Dispose();
            }

            return result;
        }

        /// <summary>
        /// Static method that compacts a Microsoft Access Database to a temporary location and restores it to its original location.
        /// </summary>
        /// <param name="path">Path of the database to compact</param>
        /// <param name="password">Database password</param>
        public static void CompactAccessDB(string path, string password)
        {
            if (String.IsNullOrEmpty(path)) return;
            FileInfo srcDBFile = new FileInfo(path);
            if (!srcDBFile.Exists) return;

            String cpyPath = String.Format("{0}.cpy", path);
            String tmpPath = String.Format("{0}.tmp", path);

            Object objJetEng = null;
            try
            {
                // The COM object is created late-bound. When the JRO.JetEngine ProgID isn't
                // registered, GetTypeFromProgID yields null and CreateInstance throws; the catch
                // below absorbs this before any file has been touched.
                objJetEng = Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"));
                if (objJetEng != null)
                {
                    // The backup is taken before compaction so the catch block has something to
                    // restore from; an existing .cpy file is overwritten.
                    srcDBFile.CopyTo(cpyPath, true);
                    // The source string names the original file, and the target string names the
                    // .tmp path with the same password.
                    String strOldConn = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Jet OLEDB:Database Password={1}", path, password);
                    String strNewConn = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password={1}", tmpPath, password);

                    Object[] args = new Object[] { strOldConn, strNewConn };
                    // Invoked by reflection because the engine type is only known at run time; it
                    // writes the compacted database to the .tmp path.
                    objJetEng.GetType().InvokeMember("CompactDatabase",
                        System.Reflection.BindingFlags.InvokeMethod, null,
                        objJetEng, args);

                    if (srcDBFile.Exists)
                    {
                        srcDBFile.IsReadOnly = false;
                        srcDBFile.Delete();
                    }

                    FileInfo tmpFile = new FileInfo(tmpPath);
                    if (tmpFile.Exists)
                    {
                        // Copies and then deletes rather than moving. The read-only flag is
                        // cleared first so Delete doesn't fail on a read-only file.
                        tmpFile.CopyTo(path, true);
                        tmpFile.IsReadOnly = false;
                        tmpFile.Delete();
                    }

                    FileInfo cpyFile = new FileInfo(cpyPath);
                    if (cpyFile.Exists)
                    {
                        cpyFile.IsReadOnly = false;
                        cpyFile.Delete();
                    }
                }
            }
            catch (Exception)
            {
                // On any failure, restores the original from the .cpy backup when one exists and
                // then removes the backup. Errors during that restore are swallowed, so failures
                // here are not reported to the caller.
                try
                {
                    if (File.Exists(cpyPath))
                    {
                        File.Copy(cpyPath, path, true);
                        File.Delete(cpyPath);
                    }
                }
                catch (Exception)
                { }
            }
            finally
            {
                // Releases the COM reference whether or not compaction succeeded.
                if (objJetEng != null)
                {
                    Marshal.ReleaseComObject(objJetEng);
                    objJetEng = null;
                }
            }
        }
    }
    //////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    public class DBConverter
    {
        /// <summary>
        /// When isArgFile is true, the string is a file path; otherwise it is the XML text itself.
        /// A missing file or unparsable text leaves IsInitialized false. For the path form,
        /// malformed XML in an existing file throws out of XmlDocument.Load and so out of this
        /// constructor.
        /// </summary>
        public DBConverter(String convertionFile, bool isArgFile)
        {
            if (isArgFile)
            {
                mIsInitialized = Load(convertionFile);
            }
            else
            {
                mIsInitialized = LoadXml(convertionFile);
            }
        }

        /// <summary>
        /// Parses an already loaded document with the same rules as the other constructor.
        /// </summary>
        public DBConverter(XmlDocument convertionDoc)
        {
            mIsInitialized = Load(convertionDoc);
        }

        /// <summary>
        /// Every progress line, generated SQL statement and error message is delivered through this
        /// event; with no subscriber, the messages are dropped.
        /// </summary>
        public event EventHandler<DBConverterEventArgs> ReportMessage;

        #region Private Fields

        /// <summary>
        /// Expected minAppVersion strings of the source and destination databases; LoadVersion only
        /// stores them when both are non-empty.
        /// </summary>
        private String mSrcVer = String.Empty;
        private String mDestVer = String.Empty;
        /// <summary>
        /// Update rules produce UPDATE statements and copy rules produce INSERT statements. Both
        /// lists keep document order and are applied in that order.
        /// </summary>
        private List<DBCopyRule> mCopyRules = new List<DBCopyRule>();
        private List<DBUpdateRule> mUpdateRules = new List<DBUpdateRule>();
        /// <summary>
        /// Distinct, trimmed table names from the tables section. They are exposed through Tables
        /// and are not consulted by Convert.
        /// </summary>
        private List<String> mSrcTables = new List<string>();
        private bool mIsInitialized = false;

        #endregion

        #region Public Properties

        public bool IsInitialized
        {
            get { return mIsInitialized; }
        }

        public String[] Tables
        {
            // Returns a new array, so callers can't change the loaded list through it.
            get { return mSrcTables.ToArray(); }
        }

        public string SrcDBVersion
        {
            get { return mSrcVer; }
        }

        public string DestDBVersion
        {
            get { return mDestVer; }
        }

        #endregion

        #region Methods for convertion

        /// <summary>
        /// Converts data from source to destination database
        /// </summary>
        /// <param name="srcDBFile">source database file</param>
        /// <param name="srcDBPass">source database password</param>
        /// <param name="destDBFile">destination database file</param>
        /// <param name="destDBPass">destination database password</param>
        /// <returns>True if convertion successfully, false otherwise</returns>
        public bool Convert(String srcDBFile, String srcDBPass, String destDBFile, String destDBPass)
        {
            // Both adapters are opened first. Then the first-row minAppVersion of tblStorageInfo
            // in each database must equal the configured version, ignoring case, before any data
            // moves. The comparison is on strings, so a configured 2.0 fails against a stored
            // 2.0.0. Any exception is reported and turned into false, and the finally block
            // disposes both adapters in every case.
            if (!IsInitialized) return false;
            DBAdapter srcAdapter = null;
            DBAdapter destAdapter = null;

            try
            {
                srcAdapter = new DBAdapter(srcDBFile, srcDBPass);
                srcAdapter.InitConnection();
                // A failing Open throws into the catch below, which reports it. This check covers
                // a connection object that exists but is not open.
                if (!srcAdapter.IsDBConnected())
                {
                    ShowMsg("Source DB connection fail");
                    return false;
                }

                destAdapter = new DBAdapter(destDBFile, destDBPass);
                destAdapter.InitConnection();
                if (!destAdapter.IsDBConnected())
                {
                    ShowMsg("Target DB connection fail");
                    return false;
                }

                DataSet storageInfoSrc = GetDatabaseTableData(srcAdapter, "tblStorageInfo");
                DataSet storageInfoDest = GetDatabaseTableData(destAdapter, "tblStorageInfo");
                // An absent table, column or row leaves the version empty. That always fails the
                // comparison below, because an initialized converter holds non-empty versions
                // only.
                String srcAppVer = String.Empty;
                String destAppVer = String.Empty;
                if (storageInfoSrc != null && storageInfoSrc.Tables.Contains("tblStorageInfo") &&
                    storageInfoSrc.Tables["tblStorageInfo"].Columns.Contains("minAppVersion") && storageInfoSrc.Tables["tblStorageInfo"].Rows.Count > 0)
                {
                    srcAppVer = storageInfoSrc.Tables["tblStorageInfo"].Rows[0]["minAppVersion"].ToString();
                }
                if (storageInfoDest != null && storageInfoDest.Tables.Contains("tblStorageInfo") &&
                    storageInfoDest.Tables["tblStorageInfo"].Columns.Contains("minAppVersion") && storageInfoDest.Tables["tblStorageInfo"].Rows.Count > 0)
                {
                    destAppVer = storageInfoDest.Tables["tblStorageInfo"].Rows[0]["minAppVersion"].ToString();
                }

                if (!mSrcVer.Equals(srcAppVer, StringComparison.OrdinalIgnoreCase) ||
                    !mDestVer.Equals(destAppVer, StringComparison.OrdinalIgnoreCase))
                {
                    ShowMsg("Databases version does mon match to converter");
                    return false;
                }
                // Once the versions match, the result is whatever the rule pass returns.
                return Convert(srcAdapter, destAdapter);

            }
            catch (Exception ex)
            {
                ShowMsg(ex.Message);
                return false;
            }
            finally
            {
                if (srcAdapter != null) srcAdapter.Dispose();
                if (destAdapter != null) destAdapter.Dispose();
            }

            return true;
        }

        /// <summary>
        /// Runs all update rules, then all copy rules, each against every row of its source table.
        /// Statements execute directly on the destination without a transaction, so rows already
        /// written stay written if a later row fails. Per-row exceptions are reported and skipped,
        /// and this method returns true whenever it finishes. Only an exception from reading a
        /// source table escapes it, into the public Convert's catch.
        /// </summary>
        private bool Convert(DBAdapter srcDB, DBAdapter destDB)
        {
            foreach (DBUpdateRule currRule in mUpdateRules)
            {
                String table = currRule.SrcTableName;
                // A rule with an empty source table name is skipped without a message.
                if (String.IsNullOrEmpty(table)) continue;
                ShowMsg(String.Format("Updating table {0}...", table));
                // Never null, because GetDatabaseTableData always returns a new DataSet; a failing
                // select throws instead.
                DataSet currTableData = GetDatabaseTableData(srcDB, table);

                if (!currTableData.Tables.Contains(table) || currTableData.Tables[table].Rows.Count <= 0)
                {
                    ShowMsg(String.Format("table {0} does not exist or is empty", table));
                    continue;
                }

                foreach (DataRow currRow in currTableData.Tables[table].Rows)
                {
                    try
                    {
                        // An empty query means the rule has nothing to write for this row; for an
                        // update rule, it can also mean the source key column is missing.
                        String query = currRule.GetQuery(currRow);
                        if (String.IsNullOrEmpty(query))
                        {
                            ShowMsg(String.Format("row skipped"));
                            continue;
                        }

                        ShowMsg(query);
                        // The affected-row count is only reported; zero rows matched by an UPDATE
                        // is not treated as an error.
                        int rowCount = destDB.ExecuteNonQuery(query);
                        ShowMsg(String.Format("Number of rows affected: {0}", rowCount));
                    }
                    catch (Exception e)
                    {
                        ShowMsg(e.Message);
                        continue;
                    }
                }
                ShowMsg(String.Format("table {0} updated", table));
            }

            // Copy rules run after every update rule, so their INSERTs reach a destination that
            // has already been updated.
            foreach (DBCopyRule currRule in mCopyRules)
            {
                String table = currRule.SrcTableName;
                if (String.IsNullOrEmpty(table)) continue;
                ShowMsg(String.Format("Copying table {0}...", table));
                DataSet currTableData = GetDatabaseTableData(srcDB, table);

                if (!currTableData.Tables.Contains(table) || currTableData.Tables[table].Rows.Count <= 0)
                {
                    ShowMsg(String.Format("table {0} does not exist or is empty", table));
                    continue;
                }

                foreach (DataRow currRow in currTableData.Tables[table].Rows)
                {
                    try
                    {
                        String query = currRule.GetQuery(currRow);
                        if (String.IsNullOrEmpty(query))
                        {
                            ShowMsg(String.Format("row skipped"));
                            continue;
                        }

                        ShowMsg(query);
                        int rowCount = destDB.ExecuteNonQuery(query);
                        ShowMsg(String.Format("Number of rows affected: {0}", rowCount));
                    }
                    catch (Exception e)
                    {
                        ShowMsg(e.Message);
                        continue;
                    }
                }
                ShowMsg(String.Format("table {0} copyed", table));
            }


            return true;
        }

        #endregion

        private void PrintDS(DataSet ds)
        {
            if (ds == null) return;
            foreach (DataTable dt in ds.Tables)
            {
                ShowMsg(dt.TableName);
                StringBuilder sb = new StringBuilder();
                foreach (DataColumn column in dt.Columns)
                {
                    sb.AppendFormat("{0}\t", column.ColumnName);
                }
                foreach (DataRow row in dt.Rows)
                {
                    sb.AppendLine();
                    foreach (DataColumn column in dt.Columns)
                    {
                        sb.AppendFormat("{0}\t", row[column.ColumnName].ToString());
                    }
                }
                sb.AppendLine();
                ShowMsg(sb.ToString());
            }
        }

        /// <summary>
        /// Returns a new DataSet holding the named table, which may be empty; query errors
        /// propagate to the caller.
        /// </summary>
        private DataSet GetDatabaseTableData(DBAdapter adapter, String table)
        {
            DataSet tableDS = new DataSet();
            adapter.SelectAllQuery(tableDS, table);
            return tableDS;
        }

        private DataSet GetDatabaseData(DBAdapter adapter, String[] tables)
        {
            DataSet tableDS = new DataSet();
            foreach (String table in tables)
            {
                adapter.SelectAllQuery(tableDS, table);
            }
            return tableDS;
        }

        /// <summary>
        /// Raises ReportMessage synchronously on the calling thread, once per message.
        /// </summary>
        private void ShowMsg(String str)
        {
            if (ReportMessage != null)
                ReportMessage(this, new DBConverterEventArgs(str));
        }

        #region Methods Load XML File

        /// <summary>
        /// A missing file gives false. With XmlResolver set to null, external resources referenced
        /// by the document are not fetched. Exceptions from XmlDocument.Load are not caught here.
        /// </summary>
        private bool Load(String fileName)
        {
            if (File.Exists(fileName))
            {
                XmlDocument convertionDoc = new XmlDocument();
                convertionDoc.XmlResolver = null;
                convertionDoc.Load(fileName);
                return Load(convertionDoc);
            }
            return false;
        }

        /// <summary>
        /// Parse errors and any exception from the section loaders are swallowed into a false
        /// result.
        /// </summary>
        private bool LoadXml(String xmlString)
        {
            XmlDocument convertionDoc = new XmlDocument();
            convertionDoc.XmlResolver = null;
            try
            {
                convertionDoc.LoadXml(xmlString);
                return Load(convertionDoc);
            }
            catch (System.Exception)
            { }
            return false;
        }

        /// <summary>
        /// The four sections are read in order: version, tables, copy, update. Each step runs only
        /// if the earlier ones succeeded. SelectSingleNode takes the first matching section, so a
        /// repeated section is ignored. Rules parsed before a failure stay in the lists, but
        /// IsInitialized is then false, so Convert never uses them.
        /// </summary>
        private bool Load(XmlDocument convertionDoc)
        {
            bool result = true;
            try
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.ConformanceLevel = ConformanceLevel.Auto;
                settings.IgnoreWhitespace = true;
                settings.IgnoreComments = true;

                {
                    XmlNodeReader versionReader = new XmlNodeReader(convertionDoc.SelectSingleNode("dbConverter/version"));
                    XmlNodeReader tablesReader = new XmlNodeReader(convertionDoc.SelectSingleNode("dbConverter/tables"));
                    XmlNodeReader copyReader = new XmlNodeReader(convertionDoc.SelectSingleNode("dbConverter/copy"));
                    XmlNodeReader updateReader = new XmlNodeReader(convertionDoc.SelectSingleNode("dbConverter/update"));

                    result = LoadVersion(versionReader);
                    if (result) result = LoadSrcTables(tablesReader);
                    if (result) result = LoadCopyRules(copyReader);
                    if (result) result = LoadUpdateRules(updateReader);
                }
            }
            catch (Exception)
            {
                result = false;
            }

            return result;
        }
        /// <summary>
        /// Looks for version elements with srcVer and destVer attributes; a later version element
        /// overrides an earlier one. Both values must be non-empty after trimming, otherwise the
        /// fields keep their previous values and loading fails. Example: srcVer="1.0" with
        /// destVer="2.0" is accepted.
        /// </summary>
        private bool LoadVersion(XmlNodeReader reader)
        {
            String srcVer = String.Empty;
            String destVer = String.Empty;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.Name == "version")
                {
                    // MoveToAttribute leaves the reader on the attribute; the next Read continues
                    // with the node after the element.
                    if (reader.MoveToAttribute("srcVer"))
                    {
                        srcVer = reader.ReadContentAsString().Trim();
                    }
                    if (reader.MoveToAttribute("destVer"))
                    {
                        destVer = reader.ReadContentAsString().Trim();
                    }
                }
            }

            bool result = !String.IsNullOrEmpty(srcVer) && !String.IsNullOrEmpty(destVer);
            if (result)
            {
                mSrcVer = srcVer;
                mDestVer = destVer;
            }
            return result;
        }

        /// <summary>
        /// Collects the text of each table element. A start tag clears the buffer, text fills it,
        /// and the closing table tag stores the trimmed text unless it is empty or already listed.
        /// For example, " tblA " followed by "tblA" adds only tblA. This loader always reports
        /// success.
        /// </summary>
        private bool LoadSrcTables(XmlNodeReader reader)
        {
            bool result = true;
            String table = String.Empty;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        {
                            table = String.Empty;
                            break;
                        }

                    case XmlNodeType.Text:
                        {
                            table = reader.Value;
                            break;
                        }

                    case XmlNodeType.EndElement:
                        {
                            if (reader.Name == "table")
                            {
                                String newTable = table.Trim();
                                if (!String.IsNullOrEmpty(newTable) && !mSrcTables.Contains(newTable))
                                {
                                    mSrcTables.Add(newTable);
                                }
                            }
                            break;
                        }
                }
            }
            return result;
        }

        /// <summary>
        /// Each table element opens a DBCopyRule, which is added to mCopyRules at once, and each
        /// field element inside it becomes a DBField on that rule. A field whose type is not
        /// number, text, bool or date is dropped without failing the load. A missing type means
        /// text.
        /// </summary>
        private bool LoadCopyRules(XmlNodeReader reader)
        {
            bool result = true;
            DBCopyRule currRule = null;
            String currTableSrcName = String.Empty;
            String currTableDestName = String.Empty;
            String currFieldSrcName = String.Empty;
            String currFieldDestName = String.Empty;
            String currFieldDefaultValue = String.Empty;
            String currFieldTypeStr = String.Empty;
            List<String> conditionList = new List<string>();
            List<String> valueList = new List<string>();
            bool result2 = true;
            DBTypeEnum currFieldTypeEnum = DBTypeEnum.text;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        {
                            if (reader.Name == "table") //begining of the new table descriptor {
                            {
                                currTableSrcName = String.Empty;
                                currTableDestName = String.Empty;
                                if (reader.MoveToAttribute("srcName"))
                                {
                                    currTableSrcName = reader.ReadContentAsString().Trim();
                                }
                                if (reader.MoveToAttribute("destName"))
                                {
                                    currTableDestName = reader.ReadContentAsString().Trim();
                                }

                                // The rule is registered before its fields are read, so a table
                                // whose fields are all rejected still produces a rule; its
                                // GetQuery then returns empty strings.
                                currRule = new DBCopyRule(currTableSrcName, currTableDestName);
                                mCopyRules.Add(currRule);
                            }
                            else
                                if (reader.Name == "field") //single destination field descriptor
                                {
                                    currFieldSrcName = String.Empty;
                                    currFieldDestName = String.Empty;
                                    currFieldDefaultValue = String.Empty;
                                    currFieldTypeEnum = DBTypeEnum.text;

                                    result2 = true;
                                    conditionList.Clear();
                                    valueList.Clear();

                                    if (reader.MoveToAttribute("srcName"))
                                    {
                                        currFieldSrcName = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("destName"))
                                    {
                                        currFieldDestName = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("default"))
                                    {
                                        currFieldDefaultValue = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("type"))
                                    {
                                        currFieldTypeStr = reader.ReadContentAsString().Trim();
                                        switch (currFieldTypeStr)
                                        {
                                            case "number":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.number;
                                                } break;
                                            case "text":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.text;
                                                } break;
                                            case "bool":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.logical;
                                                } break;
                                            case "date":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.date;
                                                } break;
                                            default:
                                                {
                                                    result2 = false;
                                                } break;
                                        }
                                    }

                                    // Conditions and new values are stored as "index_text"; for
                                    // example, condition2="IsNullOrEmpty" becomes
                                    // "2_IsNullOrEmpty". Only indexes 0 to 9 are read. The index
                                    // links a condition on any field to the new value with the
                                    // same index on any field of the same rule.
                                    for (int i = 0; i < 10; i++)
                                        if (reader.MoveToAttribute("condition" + i.ToString()))
                                        {
                                            conditionList.Add(i.ToString() + "_" + reader.ReadContentAsString().Trim());
                                        }

                                    for (int i = 0; i < 10; i++)
                                        if (reader.MoveToAttribute("newvalue" + i.ToString()))
                                        {
                                            valueList.Add(i.ToString() + "_" + reader.ReadContentAsString().Trim());
                                        }

                                    if (result2 && currRule != null)
                                    {
                                        DBField currField;
                                        // ToArray copies the lists, so clearing them for the next
                                        // field doesn't change the arrays this field keeps.
                                        if (conditionList.Count == 0 && valueList.Count == 0)
                                            currField = new DBField(currFieldSrcName, currFieldDestName, currFieldDefaultValue, currFieldTypeEnum);
                                        else
                                            currField = new DBField(currFieldSrcName, currFieldDestName, currFieldDefaultValue, currFieldTypeEnum, conditionList.ToArray(), valueList.ToArray());

                                        currRule.AddDBFiled(currField);
                                    }
                                }
                            break;
                        }
                    case XmlNodeType.EndElement:
                        {
                            // The closing table tag detaches the rule, so field elements that
                            // follow outside any table are ignored.
                            if (reader.Name == "table")
                            {
                                currRule = null;
                            }
                            break;
                        }
                }
            }
            return result;
        }

        /// <summary>
        /// Each table element carries the key mapping. srcKey names the source column whose value
        /// identifies the row, destKey names the destination column matched in the WHERE clause,
        /// and type gives the key's value type. An unknown key type skips the whole table, because
        /// currRule stays null and its fields are ignored. An unknown field type drops only that
        /// field.
        /// </summary>
        private bool LoadUpdateRules(XmlNodeReader reader)
        {
            bool result = true;
            DBUpdateRule currRule = null;
            String currTableSrcName = String.Empty;
            String currTableDestName = String.Empty;
            String currFieldSrcName = String.Empty;
            String currFieldDestName = String.Empty;
            String currFieldDefaultValue = String.Empty;
            String currFieldKeySrc = String.Empty;
            String currFieldKeyDest = String.Empty;
            String currFieldKeyCondition = String.Empty;
            String currFieldKeyValue = String.Empty;
            String currFieldKeyTypeStr = String.Empty;
            String currFieldType = String.Empty;
            bool result2 = true;
            DBTypeEnum currFieldTypeEnum = DBTypeEnum.text;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        {
                            if (reader.Name == "table") //begining of the new table descriptor {
                            {
                                currTableSrcName = String.Empty;
                                currTableDestName = String.Empty;
                                currFieldKeyCondition = String.Empty;
                                currFieldKeyValue = String.Empty;
                                currFieldKeySrc = String.Empty;
                                currFieldKeyDest = String.Empty;
                                // The key type starts as text for each table; the field branch
                                // below reuses this variable only after the rule has captured the
                                // key type.
                                currFieldTypeEnum = DBTypeEnum.text;
                                result2 = true;

                                if (reader.MoveToAttribute("srcName"))
                                {
                                    currTableSrcName = reader.ReadContentAsString().Trim();
                                }
                                if (reader.MoveToAttribute("destName"))
                                {
                                    currTableDestName = reader.ReadContentAsString().Trim();
                                }
                                if (reader.MoveToAttribute("srcKey"))
                                {
                                    currFieldKeySrc = reader.ReadContentAsString().Trim();
                                }
                                if (reader.MoveToAttribute("destKey"))
                                {
                                    currFieldKeyDest = reader.ReadContentAsString().Trim();
                                }
                                if (reader.MoveToAttribute("type"))
                                {
                                    currFieldKeyTypeStr = reader.ReadContentAsString().Trim();
                                    switch (currFieldKeyTypeStr)
                                    {
                                        case "number":
                                            {
                                                currFieldTypeEnum = DBTypeEnum.number;
                                                break;
                                            }
                                        case "text":
                                            {
                                                currFieldTypeEnum = DBTypeEnum.text;
                                                break;
                                            }
                                        case "bool":
                                            {
                                                currFieldTypeEnum = DBTypeEnum.logical;
                                                break;
                                            }
                                        case "date":
                                            {
                                                currFieldTypeEnum = DBTypeEnum.date;
                                                break;
                                            }
                                        default:
                                            {
                                                result2 = false;
                                                break;
                                            }
                                    }
                                }

                                currRule = null;

                                if (result2)
                                {
                                    currRule = new DBUpdateRule(currTableSrcName, currTableDestName, currFieldKeySrc, currFieldKeyDest, currFieldTypeEnum);
                                    mUpdateRules.Add(currRule);
                                }
                            }
                            else
                                if (reader.Name == "field") //single destination field descriptor
                                {
                                    currFieldSrcName = String.Empty;
                                    currFieldDestName = String.Empty;
                                    currFieldDefaultValue = String.Empty;
                                    currFieldTypeEnum = DBTypeEnum.text;
                                    currFieldKeyValue = String.Empty;
                                    currFieldKeyCondition = String.Empty;
                                    result2 = true;

                                    if (reader.MoveToAttribute("srcName"))
                                    {
                                        currFieldSrcName = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("destName"))
                                    {
                                        currFieldDestName = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("default"))
                                    {
                                        currFieldDefaultValue = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("type"))
                                    {
                                        currFieldType = reader.ReadContentAsString().Trim();
                                        switch (currFieldType)
                                        {
                                            case "number":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.number;
                                                    break;
                                                }
                                            case "text":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.text;
                                                    break;
                                                }
                                            case "bool":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.logical;
                                                    break;
                                                }
                                            case "date":
                                                {
                                                    currFieldTypeEnum = DBTypeEnum.date;
                                                    break;
                                                }
                                            default:
                                                {
                                                    result2 = false;
                                                    break;
                                                }
                                        }
                                    }

                                    if (reader.MoveToAttribute("condition"))
                                    {
                                        currFieldKeyCondition = reader.ReadContentAsString().Trim();
                                    }
                                    if (reader.MoveToAttribute("newvalue"))
                                    {
                                        currFieldKeyValue = reader.ReadContentAsString().Trim();
                                    }

                                    if (result2 && currRule != null)
                                    {
                                        DBField currField;
                                        if (String.IsNullOrEmpty(currFieldKeyCondition) && String.IsNullOrEmpty(currFieldKeyValue))
                                            currField = new DBField(currFieldSrcName, currFieldDestName, currFieldDefaultValue, currFieldTypeEnum);
                                        else
                                            currField = new DBField(currFieldSrcName, currFieldDestName, currFieldDefaultValue, currFieldTypeEnum);

                                        currRule.AddDBFiled(currField);
                                    }
                                }
                            break;
                        }
                    case XmlNodeType.EndElement:
                        {
                            if (reader.Name == "table") //ending of table descriptor
                            {
                                currRule = null;
                            }
                            break;
                        }
                }
            }
            return result;
        }

        #endregion
    }
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    public class DBConverterEventArgs : EventArgs
    {
        public DBConverterEventArgs(String message)
        {
            mMessage = message;
        }
        protected String mMessage;
        public String Message { get { return mMessage; } }
    }
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    public abstract class DBConvertionRule
    {
        protected DBConvertionRule(String srcTableName, String destTableName)
        {
            SrcTableName = srcTableName;
            DestTableName = destTableName;
            FieldsList = new List<DBField>();
        }

        /// <summary>
        /// Builds one SQL statement for a source row, or returns an empty string when the row
        /// yields nothing to write; Convert skips empty results.
        /// </summary>
        public abstract String GetQuery(DataRow row);

        protected List<DBField> FieldsList { get; private set; }

        public String SrcTableName
        {
            get;
            protected set;
        }

        public String DestTableName
        {
            get;
            protected set;
        }

        /// <summary>
        /// Appends without checking for duplicates, so a field added twice appears twice in the
        /// statement.
        /// </summary>
        public void AddDBFiled(DBField field)
        {
            FieldsList.Add(field);
        }
    }
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    public class DBCopyRule : DBConvertionRule
    {
        public DBCopyRule(String srcTableName, String destTableName)
            : base(srcTableName, destTableName)
        {
        }

        /// <summary>
        /// Works in three passes: size the condition slots, evaluate conditions and collect
        /// replacement values per slot, then build the column and value lists, applying
        /// replacements whose slot condition held.
        /// </summary>
        public override String GetQuery(DataRow row)
        {
            if (row == null) return String.Empty;

            int processedFields = 0;

            StringBuilder valuesStr = new StringBuilder();
            StringBuilder fieldsStr = new StringBuilder();

            bool[] valueCondition;
            String[] item2NewValueList;
            // Sized to the highest index in any field's conditions or new values plus one. For
            // example, entries "0_x" and "3_y" give four slots, even when slots 1 and 2 are
            // unused.
            int countOfConditions = 0;
            foreach (DBField item in FieldsList)
            {
                if (item.Conditions != null)
                {
                    foreach (String conditionStr in item.Conditions)
                        countOfConditions = Math.Max(countOfConditions, int.Parse(conditionStr.Substring(0, conditionStr.IndexOf("_"))) + 1);
                }
                if (item.NewValues != null)
                {
                    foreach (String newValueStr in item.NewValues)
                        countOfConditions = Math.Max(countOfConditions, int.Parse(newValueStr.Substring(0, newValueStr.IndexOf("_"))) + 1);
                }
            }

            valueCondition = new bool[countOfConditions];
            item2NewValueList = new String[countOfConditions];

            // Second pass: each field's conditions are tested against that field's own value and
            // set their slot flag. When two fields use the same slot, the later field in the list
            // decides.
            foreach (DBField item in FieldsList)
            {
                String tableValue = null;
                String tempStr = null;

                if (row.Table.Columns.Contains(item.SrcFieldName))
                {
                    tableValue = item.InsertValue(row[item.SrcFieldName]);
                    // tempStr keeps the raw string form while tableValue holds the formatted
                    // literal, so a condition can match either. For a text column holding abc, the
                    // condition abc matches the raw form.
                    tempStr = row[item.SrcFieldName].ToString();
                }
                else
                {
                    tableValue = item.InsertValue(null);
                    tempStr = String.Empty;
                }


                if (item.NewValues != null && item.NewValues.Length > 0)
                {
                    foreach (String newValueStr in item.NewValues)
                    {
                        int separatorIndex = newValueStr.IndexOf("_");
                        String index = newValueStr.Substring(0, separatorIndex);
                        String value = newValueStr.Substring(separatorIndex + 1);

                        int indexOfItem = int.Parse(index);
                        // PFormatValue leaves integers unquoted and formats other text by this
                        // field's type. For example, 7 stays 7, and N/A in a text field becomes
                        // N/A in double quotes.
                        item2NewValueList[indexOfItem] = item.PFormatValue(value);
                    }
                }


                if (item.Conditions != null && item.Conditions.Length > 0)
                {
                    foreach (String conditionStr in item.Conditions)
                    {
                        int separatorIndex = conditionStr.IndexOf("_");
                        String index = conditionStr.Substring(0, separatorIndex);
                        String value = conditionStr.Substring(separatorIndex + 1);

                        int indexOfItem = int.Parse(index);
                        // The words !IsNullOrEmpty and IsNullOrEmpty test the formatted value. A
                        // text field formats an empty value as two quote marks, so IsNullOrEmpty
                        // becomes true only when InsertValue returned null, for example a number
                        // field holding DBNull with no default.
                        if ((value.Equals("!IsNullOrEmpty") && !String.IsNullOrEmpty(tableValue)) ||
                            (value.Equals("IsNullOrEmpty") && String.IsNullOrEmpty(tableValue)) ||
                            (value.Equals(tempStr) || value.Equals(tableValue)))
                        {
                            valueCondition[indexOfItem] = true;
                        }
                        else
                        {
                            valueCondition[indexOfItem] = false;
                        }
                    }
                }
            }

            // Third pass: a field contributes only when it has a destination name and a non-null
            // value, so a field with neither a value nor a usable default is left out of the
            // INSERT entirely.
            foreach (DBField item in FieldsList)
            {
                String tableValue = null;

                if (row.Table.Columns.Contains(item.SrcFieldName))
                {
                    tableValue = item.InsertValue(row[item.SrcFieldName]);
                }
                else
                {
                    tableValue = item.InsertValue(null);
                }

                if (tableValue != null && !String.IsNullOrEmpty(item.DestFieldName))
                {
                    if (item.NewValues != null && item.NewValues.Length > 0)
                    {
                        foreach (String newValueStr in item.NewValues)
                        {
                            int separatorIndex = newValueStr.IndexOf("_");
                            String index = newValueStr.Substring(0, separatorIndex);
                            int indexOfItem = int.Parse(index);

                            // A slot whose condition was never set stays false, so its new value
                            // is never used; when several slots apply, the last one in the field's
                            // NewValues wins. Example: condition "1_IsNullOrEmpty" on field A and
                            // new value "1_0" on field B. When A is null, B is written as 0
                            // instead of its own value, provided B's own value is non-null.
                            tableValue = valueCondition[indexOfItem] ? item2NewValueList[indexOfItem] : tableValue;
                        }
                    }

                    // processedFields counts the columns written so far and decides whether a
                    // leading comma is needed.
                    if (processedFields > 0)
                    {
                        fieldsStr.AppendFormat(", {0}", item.InsertDestFieldName);
                        valuesStr.AppendFormat(", {0}", tableValue);
                    }
                    else
                    {
                        fieldsStr.AppendFormat("{0}", item.InsertDestFieldName);
                        valuesStr.AppendFormat("{0}", tableValue);
                    }
                    processedFields++;
                }
            }

            // Example: Name as text abc and Qty as number 5 into tblB give INSERT INTO tblB
            // ([Name], [Qty]) VALUES ("abc", 5). With no usable field, the empty string tells
            // Convert to skip the row.
            return processedFields > 0 ?
                String.Format("INSERT INTO {0} ({1}) VALUES ({2})", DestTableName, fieldsStr.ToString(), valuesStr.ToString())
                : String.Empty;
        }
    }
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    public class DBField
    {
        /// <summary>
        /// Without condition arrays, Conditions and NewValues stay null, which DBCopyRule.GetQuery
        /// treats as having none.
        /// </summary>
        public DBField(String srcFieldName, String destFieldName, String defaultValue, DBTypeEnum fieldTypr)
        {
            mDefaultValue = defaultValue;
            mSrcName = srcFieldName;
            mDestName = destFieldName;
            mType = fieldTypr;
            mCondition = null;
            mNewValue = null;
        }
        /// <summary>
        /// The arrays are kept as given; entries are expected in "index_text" form, because
        /// DBCopyRule.GetQuery splits them at the first underscore.
        /// </summary>
        public DBField(String srcFieldName, String destFieldName, String defaultValue, DBTypeEnum fieldTypr, String[] condition, String[] newvalue)
        {
            mDefaultValue = defaultValue;
            mSrcName = srcFieldName;
            mDestName = destFieldName;
            mType = fieldTypr;
            mCondition = condition;
            mNewValue = newvalue;
        }

        #region Private properties

        /// <summary>
        /// The loaders always pass a non-null default, possibly empty; whether it counts as a
        /// default is decided by IsValue together with the type.
        /// </summary>
        private String mDefaultValue;
        private String mSrcName;
        private String mDestName;
        private DBTypeEnum mType;
        private String[] mCondition;
        private String[] mNewValue;
        #endregion

        public String DefaultValue
        {
            get
            {
                return mDefaultValue;
            }
        }

        public String SrcFieldName
        {
            get
            {
                return mSrcName;
            }
        }

        public String DestFieldName
        {
            get
            {
                return mDestName;
            }
        }

        public String InsertDestFieldName
        {
            get
            {
                // Brackets the destination name for the INSERT column list, so Qty becomes [Qty];
                // DBUpdateRule uses DestFieldName without brackets.
                return String.Format("[{0}]", mDestName);
            }
        }

        public DBTypeEnum FieldType
        {
            get
            {
                return mType;
            }
        }

        public String[] Conditions
        {
            get
            {
                return mCondition;
            }
        }
        public String[] NewValues
        {
            get
            {
                return mNewValue;
            }
        }

        /// <summary>
        /// For a text field, an empty default still counts, so the fallback is an empty string
        /// literal; for other types, an empty default means there is no default.
        /// </summary>
        public bool HasDefaultValue
        {
            get
            {
                return IsValue(mDefaultValue, mType);
            }
        }

        /// <summary>
        /// Null is never a value, a non-empty string always is, and an empty string counts only for
        /// text. So ("", number) gives false, while ("", text) gives true.
        /// </summary>
        private bool IsValue(String value, DBTypeEnum type)
        {
            if (value == null)
            {
                return false;
            }
            else if (!String.IsNullOrEmpty(value) || type == DBTypeEnum.text)
            {
                return true;
            }

            return false;
        }

        public static String FormatValue(String value, DBTypeEnum type)
        {
            switch (type)
            {
                case DBTypeEnum.number:
                    {
                        decimal numValue;
                        // NumberStyles.Float accepts surrounding whitespace, a sign, a decimal
                        // point and an exponent, but no thousands separator. So " 3.5 " returns
                        // 3.5, while 1,000 is written quoted.
                        if (decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out numValue))
                        {
                            return value.Trim();
                        }
                        // A non-number in a number field is written as a double-quoted string with
                        // its own double quotes turned into single quotes.
                        return String.Format("\"{0}\"", value.Replace('"', '\''));
                    }

                case DBTypeEnum.logical:
                    {
                        // Only the text True, in any case, gives 1; False, 0, yes or anything else
                        // gives 0.
                        if (value.Equals("True", StringComparison.OrdinalIgnoreCase))
                        {
                            return "1";
                        }
                        else
                        {
                            return "0";
                        }

                    }

                default:
                    {
                        // Text and date values are both quoted, and a date goes out in whatever
                        // string form the source produced.
                        return String.Format("\"{0}\"", value.Replace('"', '\''));
                    }
            }
        }

        private String FormatValue(String value)
        {
            return FormatValue(value, mType);
        }

        /// <summary>
        /// Used for new values from the rule file. Anything int.Parse accepts under the current
        /// culture is returned unchanged and unquoted whatever the type; everything else is
        /// formatted by type. So 12 stays 12 even in a text field, while abc in a text field gets
        /// quoted.
        /// </summary>
        public String PFormatValue(String value)
        {
            try
            {
                int numValue = int.Parse(value);
                return value;
            }
            catch (Exception)
            {
                return FormatValue(value, mType);
            }
        }

        /// <summary>
        /// Null means the column is absent, so the default is used. Otherwise the value's string
        /// form is tested with IsValue and, failing that, the default is tried. Example: a bool
        /// column holding DBNull gives an empty string, which isn't a bool value, so the result is
        /// the formatted default, or null when the default is empty.
        /// </summary>
        public String InsertValue(Object fromDBValue)
        {
            if (fromDBValue == null)
            {
                if (HasDefaultValue)
                {
                    return FormatValue(mDefaultValue);
                }
                else
                {
                    return null;
                }
            }

            String keyTemp = fromDBValue.ToString();
            if (IsValue(keyTemp, mType))
            {
                return FormatValue(keyTemp);
            }

            // This recursion goes at most one level, because the null branch doesn't recurse.
            return InsertValue(null);
        }
    }
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    //////////////////////////////////////////////////////////////////
    public class DBUpdateRule : DBConvertionRule
    {
        public DBUpdateRule(String srcTableName, String destTableName, string srcKeyName, string destKeyName, DBTypeEnum destKeyTypr)
            : base(srcTableName, destTableName)
        {
            mSrcKey = srcKeyName;
            mDestKey = destKeyName;
            mType = destKeyTypr;
        }

        /// <summary>
        /// Without both key names, the statement has no WHERE clause and so changes every row of
        /// the destination table. With them, a row lacking the source key column yields an empty
        /// string and is skipped.
        /// </summary>
        public override String GetQuery(DataRow row)
        {
            if (row == null) return String.Empty;

            int processedFields = 0;


            bool hasWhere = !String.IsNullOrEmpty(mSrcKey) && !String.IsNullOrEmpty(mDestKey);
            String keySrcTemp = String.Empty;

            if (hasWhere)
            {
                if (row.Table.Columns.Contains(mSrcKey))
                {
                    // The key value is formatted by the rule's key type; a number key 42 gives 42,
                    // and a text key A1 gives A1 in double quotes.
                    keySrcTemp = DBField.FormatValue(row[mSrcKey].ToString(), mType);
                }
                else
                {
                    return String.Empty;
                }
            }

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("UPDATE {0} ", DestTableName);

            foreach (DBField item in FieldsList)
            {
                if (row.Table.Columns.Contains(item.SrcFieldName))
                {
                    item.InsertValue(row[item.SrcFieldName]);
                }
                else
                {
                    item.InsertValue(null);
                }
            }
            // Each field with a destination name and a non-null value becomes Table.Field=value.
            // Condition and new-value arrays are not applied here.
            foreach (DBField item in FieldsList)
            {
                String value = null;

                if (row.Table.Columns.Contains(item.SrcFieldName))
                {
                    value = item.InsertValue(row[item.SrcFieldName]);
                }
                else
                {
                    value = item.InsertValue(null);
                }

                if (value != null && !string.IsNullOrEmpty(item.DestFieldName))
                {
                    if (processedFields > 0)
                    {
                        sb.AppendFormat(", {0}.{1}={2}", DestTableName, item.DestFieldName, value);
                    }
                    else
                    {
                        sb.AppendFormat("SET {0}.{1}={2}", DestTableName, item.DestFieldName, value);
                    }
                    processedFields++;
                }
            }

            // With no field to set, an empty string tells Convert to skip the row, even when the
            // key is present.
            if (processedFields > 0)
            {
                if (hasWhere)
                {
                    // Example: table tblB, fields Qty=5 and Name="x", keys ID to ID with number
                    // type and key 3 give UPDATE tblB SET tblB.Qty=5, tblB.Name="x" WHERE
                    // tblB.ID=3.
                    sb.AppendFormat(" WHERE {0}.{1}={2}", DestTableName, mDestKey, keySrcTemp);
                }
                return sb.ToString();
            }

            return String.Empty;
        }

        /// <summary>
        /// Source column whose value identifies the destination row; when it or mDestKey is empty,
        /// no WHERE clause is produced.
        /// </summary>
        private String mSrcKey;
        /// <summary>
        /// Destination column compared with the source key value in the WHERE clause.
        /// </summary>
        private String mDestKey;
        /// <summary>
        /// Type used to format the key value, taken from the table element's type attribute.
        /// </summary>
        private DBTypeEnum mType;
    }
}
