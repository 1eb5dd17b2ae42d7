/*
 * Opens an exclusive Jet OLE DB connection to a storage file and routes tree-element reads,
 * inserts, updates, deletes and moves through four visitor objects built on that connection.
 * InitConnection must run first: it builds the connection and the visitors, and CloseConnection or
 * Dispose tears them down. Each data operation hands the visitor the current transaction and
 * clears it again in a finally block. Because of this, work done between BeginTransaction and
 * EndTransaction or RollbackTransaction shares one transaction. Loading the storage root also
 * checks its stored minimum versions against the running application and a configured minimum
 * database version.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Text;
using Studio.Data.Library.Storage.DatabaseVisitors;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.Database;
using Studio.Logger;
using Studio.Settings;

namespace Studio.Data.Library.Storage
{
    /// <summary>
    /// Owns the connection, the visitors and the open transaction, so one instance serves one
    /// storage file at a time.
    /// </summary>
    public class DatabaseAdapter : IDisposable
    {
        #region Private Fields
        /// <summary>
        /// Version of the running application, compared against the storage's stored minimum; null
        /// or empty makes every load of a storage root fail the application check.
        /// </summary>
        private string mAppVersion = null;
        private OleDbConnection mConnection = null;

        /// <summary>
        /// The four visitors are created together in InitConnection and disposed together in
        /// CloseConnection; they are null before InitConnection and after closing.
        /// </summary>
        private SelectVisitor mSelectVisitor = null;
        private UpdateVisitor mUpdateVisitor = null;
        private DeleteVisitor mDeleteVisitor = null;
        private InsertVisitor mInsertVisitor = null;
        /// <summary>
        /// At most one transaction is open; BeginTransaction reuses it instead of nesting.
        /// </summary>
        private OleDbTransaction mTransaction = null;
        #endregion

        #region Public Properties
        public DataStorage Storage { get; private set; }
        /// <summary>
        /// Replacing the transaction first disposes the previous one, ignoring any error, so
        /// setting null after Commit or Rollback also releases it.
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
                    // The assignment sits in finally, so the new value is stored even if disposing
                    // the old transaction threw.
                    mTransaction = value;
                }
            }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabaseAdapter"/> class.
        /// </summary>
        /// <param name="storage">The storage.</param>
        /// <exception cref="System.ArgumentNullException">storage</exception>
        public DatabaseAdapter(DataStorage storage, string appVersion)
        {
            // Storage is required because Insert and Contains fall back to it as the tree root.
            if (storage == null)
            {
                throw new ArgumentNullException("storage");
            }

            mAppVersion = appVersion;
            Storage = storage;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Initializes the connection.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">this.Storage</exception>
        public void InitConnection()
        {
            if (Storage == null)
            {
                throw new ArgumentNullException("this.Storage");
            }

            // Uses the path and password held by the storage element itself.
            InitConnection(Storage.Path, Storage.Password);
        }

        /// <summary>
        /// Initializes the connection.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="password">The password.</param>
        /// <exception cref="System.ArgumentNullException">path</exception>
        private void InitConnection(string path, string password)
        {
            // Closes the old connection...
            CloseConnection();

            // The path is checked after the old connection has already been closed, so a bad path
            // leaves the adapter with no connection.
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            // An empty password is replaced with a fixed default before it goes into the
            // connection string.
            if (string.IsNullOrEmpty(password))
            {
                password = "<DEFAULT_DATABASE_PASSWORD>";
            }

            StringBuilder connString = new StringBuilder();
            connString.Append("Provider=Microsoft.Jet.OLEDB.4.0");
            connString.Append(";OLE DB Services=-4");
            // The path is quoted so spaces in it survive connection-string parsing.
            connString.AppendFormat(";Data Source=\"{0}\"", path);
            connString.AppendFormat(";Jet OLEDB:Database Password={0}", password);
            // Requests exclusive access to the database file for the life of the connection.
            connString.Append(";Mode=Share Exclusive");

            // CloseConnection has just cleared mConnection, so this branch runs on every call and
            // a fresh connection is opened each time.
            if (mConnection == null || mConnection.State != ConnectionState.Open)
            {
                mConnection = new OleDbConnection(connString.ToString());
                mConnection.Open();
            }

            // Reached only after Open succeeded, since a failing Open throws before this point;
            // all four visitors then share the new connection.
            if (mConnection != null)
            {
                mSelectVisitor = new SelectVisitor(mConnection);
                mUpdateVisitor = new UpdateVisitor(mConnection);
                mDeleteVisitor = new DeleteVisitor(mConnection);
                mInsertVisitor = new InsertVisitor(mConnection);
            }
        }

        /// <summary>
        /// Closes the connection.
        /// </summary>
        public void CloseConnection()
        {
            // Visitors are released before the connection they hold.
            if (mSelectVisitor != null)
            {
                mSelectVisitor.Dispose();
                mSelectVisitor = null;
            }

            if (mUpdateVisitor != null)
            {
                mUpdateVisitor.Dispose();
                mUpdateVisitor = null;
            }

            if (mDeleteVisitor != null)
            {
                mDeleteVisitor.Dispose();
                mDeleteVisitor = null;
            }

            if (mInsertVisitor != null)
            {
                mInsertVisitor.Dispose();
                mInsertVisitor = null;
            }

            // A transaction still open at close is rolled back, not committed. Work begun with
            // BeginTransaction and never ended is therefore discarded.
            if (mTransaction != null)
            {
                try
                {
                    mTransaction.Rollback();
                    mTransaction.Dispose();
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
                finally
                {
                    mTransaction = null;
                }
            }

            // Close and Dispose are tried separately so a failure in Close still lets Dispose run;
            // errors are logged, not rethrown.
            if (mConnection != null)
            {
                try
                {
                    mConnection.Close();
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }

                try
                {
                    mConnection.Dispose();
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
                finally
                {
                    // The field is cleared in finally, so the adapter always ends without a
                    // connection even if Close or Dispose threw.
                    mConnection = null;
                    OleDbConnection.ReleaseObjectPool();
                    GC.Collect();
                }
            }
        }

        /// <summary>
        /// Check the application version
        /// </summary>
        /// <returns></returns>
        private bool CheckAppVersion(DataStorage storage)
        {
            // Returns false, which the caller turns into DatabaseApplicationException, when either
            // the stored minimum or the application version is missing.
            if (string.IsNullOrEmpty(storage.MinAppVersion) || string.IsNullOrEmpty(mAppVersion))
            {
                return false;
            }

            // True when the storage's minimum application version is less than or equal to the
            // running version, e.g. minimum "2.1" and running "2.3" gives true.
            return this.CompareVersionStrings(storage.MinAppVersion.Trim(), mAppVersion.Trim());
        }

        /// <summary>
        /// Check the database version
        /// </summary>
        /// <returns></returns>
        private bool CheckDBVersion(DataStorage storage)
        {
            // This check is gated on the same two values as CheckAppVersion, even though only the
            // stored value is compared below.
            if (string.IsNullOrEmpty(storage.MinAppVersion) || string.IsNullOrEmpty(mAppVersion))
            {
                return false;
            }

            // True when the configured minimum database version is less than or equal to the
            // version string stored in the storage.
            return this.CompareVersionStrings(Studio.Settings.Properties.Settings.Default.MinDBVersion, storage.MinAppVersion);
        }

        /// <summary>
        /// Returns whether version1 &lt;= version2 under System.Version ordering; empty input gives
        /// false.
        /// </summary>
        private bool CompareVersionStrings(string version1, string version2)
        {
            if (string.IsNullOrEmpty(version1) || string.IsNullOrEmpty(version2))
            {
                return false;
            }

            // System.Version parsing throws on strings that are not two to four numeric parts.
            Version scadaVersion = new Version(version1);
            Version databaseVersion = new Version(version2);

            // Missing parts rank lower, so "2.1" compared with "2.1.0" gives true while "2.1" with
            // "2.0.5" gives false.
            return scadaVersion <= databaseVersion;
        }

        /// <summary>
        /// Gets the database elements.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <exception cref="System.ArgumentNullException">parent</exception>
        public void GetDatabaseElements(IElement parent, bool checkDatabaseVersion = true)
        {
            // Loads one level of children under the given element; deeper levels are read by
            // calling again with each child.
            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            try
            {
                // Every branch below reads inside the active transaction, or without one when none
                // is open.
                mSelectVisitor.Transaction = CurrentTransaction;

                // The storage root is read first so its stored minimum version is available for
                // the checks that follow.
                DataStorage storage = parent as DataStorage;
                if (storage != null)
                {
                    ((AbstractElement)storage).Accept(mSelectVisitor);

                    // Only the database check can be skipped; the application check below always
                    // runs for a storage root.
                    if (checkDatabaseVersion)
                    {
                        if (!this.CheckDBVersion(storage))
                        {
                            throw new DatabaseVersionException(Studio.Settings.Properties.Settings.Default.MinDBVersion, storage.MinAppVersion);
                        }
                    }

                    if (!this.CheckAppVersion(storage))
                    {
                        throw new DatabaseApplicationException(storage.MinAppVersion);
                    }

                    // Top-level children of the storage: substations, devices, file folders, users
                    // and the default access level.
                    new DataSubStation(parent).Accept(mSelectVisitor);
                    new DataDevice(parent).Accept(mSelectVisitor);
                    new DataFileFolder(parent).Accept(mSelectVisitor);
                    new ACUser(parent).Accept(mSelectVisitor);
                    new ACDefaultLevel(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataSubStation)
                {
                    new DataVoltageLevel(parent).Accept(mSelectVisitor);
                    new DataDevice(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataVoltageLevel)
                {
                    new DataBay(parent).Accept(mSelectVisitor);
                    new DataDevice(parent).Accept(mSelectVisitor);
                    new DataFileFolder(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataBay)
                {
                    new DataDevice(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataDevice)
                {
                    new DataDevicePort(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataDevicePort)
                {
                    // Connection folders are loaded only for ports whose parent device is not a
                    // template; file folders are loaded for every port.
                    DataDevice device = parent.Parent as DataDevice;
                    if (device != null && !device.IsTemplate)
                    {
                        new DataConnectionFolder(parent).Accept(mSelectVisitor);
                    }

                    new DataFileFolder(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataFileFolder)
                {
                    new DataFile(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataConnectionFolder)
                {
                    new DataSerialConnection(parent).Accept(mSelectVisitor);
                    new DataModemConnection(parent).Accept(mSelectVisitor);
                    new DataEthernetConnection(parent).Accept(mSelectVisitor);
                    new DataParallelConnection(parent).Accept(mSelectVisitor);
                }
                else if (parent is DataConnection)
                {
                    // Connection has no children yet.
                }
                else if (parent is DataFile)
                {
                    // File has no children.
                }
                else if (parent is ACUser)
                {
                    // Security Panel doesn't have children.
                }
                else if (parent is ACDefaultLevel)
                {
                    // ACDefaultLevel doesn't have children.
                }
                else
                {
                    // Any element type not listed here is rejected, so a new element type needs
                    // its own branch.
                    throw new ArgumentException(parent.GetType().ToString());
                }
            }
            finally
            {
                // Clearing the transaction in finally keeps the shared visitor from holding a
                // reference that outlives this call.
                mSelectVisitor.Transaction = null;
            }
        }

        /// <summary>
        /// Deletes the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <exception cref="System.ArgumentNullException">element</exception>
        public void Delete(IDatabaseElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            try
            {
                // Deletes run in the current transaction if one is open, so a later
                // RollbackTransaction can undo them.
                mDeleteVisitor.Transaction = CurrentTransaction;
                element.Accept(mDeleteVisitor);
            }
            finally
            {
                mDeleteVisitor.Transaction = null;
            }
        }

        /// <summary>
        /// Inserts the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="parent">The parent.</param>
        /// <exception cref="System.ArgumentNullException">element</exception>
        public void Insert(IDatabaseElement element, IDatabaseElement parent)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Remembered so the element's parent can be restored if the insert fails.
            IElement oldParent = element.Parent;
            try
            {
                mInsertVisitor.Transaction = CurrentTransaction;

                if (parent == null)
                {
                    // With no parent given, the element goes under the storage root; ACUser is
                    // accepted there even when the root's collection would reject it.
                    if (this.Storage.Elements.IsCompatible(element) || element is ACUser)
                    {
                        // The parent is assigned before the insert runs and is restored if the
                        // insert fails.
                        element.Parent = this.Storage;
                        element.Accept(mInsertVisitor);
                    }
                    else
                    {
                        throw new IncompatibleElementException(element, this.Storage);
                    }
                }
                else
                {
                    if (parent.Elements.IsCompatible(element))
                    {
                        // The visitor reads the element's Parent during the insert, so it must be
                        // set before Accept.
                        element.Parent = parent;
                        element.Accept(mInsertVisitor);
                    }
                    else
                    {
                        throw new IncompatibleElementException(element, parent);
                    }
                }
            }
            catch (Exception ex)
            {
                // Every failure, including IncompatibleElementException, is logged and
                // rethrown, so callers see the exception from Insert.
                element.Parent = oldParent;
                // The parent is restored before logging, so the element is back in its original
                // place when the caller sees the exception.
                EventLogger.Instance.WriteException("Exception occurred while inserting element to database.", ex);
                throw;
            }
            finally
            {
                mInsertVisitor.Transaction = null;
            }
        }

        /// <summary>
        /// Determines whether [contains] [the specified element].
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns>
        /// 	<c>true</c> if [contains] [the specified element]; otherwise, <c>false</c>.
        /// </returns>
        public bool Contains(IElement element)
        {
            // A null element is reported as not contained rather than raising an error.
            if (element == null)
            {
                return false;
            }

            // Fast path for the storage itself and its direct children before the recursive
            // search.
            if (Storage == element || Storage == element.Parent)
            {
                return true;
            }

            return ContainsRecurrence(element, Storage);
        }

        /// <summary>
        /// Compares by name only, so a different element with the same name also counts.
        /// </summary>
        public bool ContainsName(IElement element, IElement parent)
        {
            return ContainsName(element.Name, parent);
        }

        /// <summary>
        /// Determines whether the parent contains an element with the given name.
        /// </summary>
        /// <param name="elementName"></param>
        /// <param name="parent"></param>
        /// <returns></returns>
        public static bool ContainsName(string elementName, IElement parent)
        {
            // Case-insensitive under the current culture, e.g. "Bay1" matches "BAY1"; an empty
            // parent gives false.
            foreach (IElement element in parent.Elements.AsReadOnly)
            {
                if (element.Name.Equals(elementName, StringComparison.CurrentCultureIgnoreCase))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Updates the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <exception cref="System.ArgumentNullException">element</exception>
        public void Update(IElement element)
        {
            // Writes the element's current state, including its Parent, so Move depends on the
            // parent being changed before this call.
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            try
            {
                mUpdateVisitor.Transaction = CurrentTransaction;
                element.Accept(mUpdateVisitor);
            }
            finally
            {
                mUpdateVisitor.Transaction = null;
            }
        }

        /// <summary>
        /// Moves the specified element from one tree node to another.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="newParent">The new parent.</param>
        public void Move(IDatabaseElement element, IDatabaseElement newParent)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            if (newParent == null)
            {
                throw new ArgumentNullException("newParent");
            }

            // Checks type compatibility and then name uniqueness before anything is changed.
            if (newParent.Elements.IsCompatible(element))
            {
                if (ContainsName(element, newParent))
                {
                    throw new ParentContainsException(element.Name, newParent.Name);
                }

                // The old parent is kept both to restore on a matching failure and to remove the
                // element from afterwards.
                IElement tempParent = element.Parent;

                element.Parent = newParent;
                try
                {
                    Update(element);
                }
                catch (Exception exc)
                {
                    // Only a failure whose message is exactly "Database error!" restores the old
                    // parent; any other exception is rethrown with the new parent still set.
                    if (exc.Message == "Database error!")
                    {
                        element.Parent = tempParent;
                    }
                    throw;
                }

                // In-memory collections are updated only after the database update succeeded.
                tempParent.Elements.Remove(element);
                newParent.Elements.Add(element);
            }
            else
            {
                throw new IncompatibleElementException(newParent, element);
            }
        }

        /// <summary>
        /// Begins the transaction.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">Adapter connection is not initialized.</exception>
        public void BeginTransaction()
        {
            // Throws when InitConnection has not run; a connection that exists but is closed is
            // reopened.
            if (mConnection != null)
            {
                if (mConnection.State != ConnectionState.Open)
                {
                    mConnection.Open();
                }
            }
            else
            {
                throw new ArgumentNullException("mConnection");
            }

            // A second BeginTransaction while one is open does nothing, so a single EndTransaction
            // then commits all the work.
            if (CurrentTransaction == null)
            {
                CurrentTransaction = mConnection.BeginTransaction();
            }
        }

        /// <summary>
        /// Ends the transaction.
        /// </summary>
        public void EndTransaction()
        {
            if (CurrentTransaction != null)
            {
                // Commit runs before the setter disposes the transaction; with no open transaction
                // both this and RollbackTransaction do nothing.
                CurrentTransaction.Commit();
                CurrentTransaction = null;
            }
        }

        public void RollbackTransaction()
        {
            if (CurrentTransaction != null)
            {
                CurrentTransaction.Rollback();
                CurrentTransaction = null;
            }
        }

        /// <summary>
        /// Dispose Adapter.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the specified disposing.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> [disposing].</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only the managed path releases resources; with disposing false nothing is closed.
            if (disposing)
            {
                CloseConnection();
            }
        }
        #endregion

        /// <summary>
        /// Depth-first search for a child of exactly the given runtime type and database id,
        /// returning the first match in collection order.
        /// </summary>
        private IDatabaseElement FindElement(Type elementType, long databaseId, IElement root)
        {
            IDatabaseElement tempElement = null;

            foreach (IDatabaseElement child in root.Elements.AsReadOnly)
            {
                if (child.GetType() == elementType && child.DatabaseId == databaseId)
                {
                    return child;
                }

                // Files are not searched for children, so their subtrees are skipped.
                if (!(child is DataFile))
                {
                    tempElement = FindElement(elementType, databaseId, child);
                }

                // A match found deeper in the tree stops the loop at once and is returned upward.
                if (tempElement != null)
                {
                    return tempElement;
                }
            }

            return tempElement;
        }

        /// <summary>
        /// Determines whether the element exists in the parent or any of its descendants.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="parent">The parent.</param>
        /// <returns>
        /// true if so false.
        /// </returns>
        private bool ContainsRecurrence(IElement element, IElement parent)
        {
            // Recursion walks the whole subtree below parent, checking each level's direct
            // collection before descending into its children.
            Utilities.CheckInput(parent);

            if (parent.Elements.Contains(element))
            {
                return true;
            }

            foreach (IElement child in parent.Elements.AsReadOnly)
            {
                if (ContainsRecurrence(element, child))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
