/*
 * Keeps one storage tree in step with two backends: a database, reached through the
 * DatabaseAdapter, and the file system, reached through the FileSystemAdapter. The constructor and
 * ReinitializeManager derive the root DataStorage from a path, create its file from an empty
 * template when it is missing, and bind a database adapter to that root. Insert, copy, delete and
 * update wrap their database work in a transaction on that adapter and pair it with the matching
 * file operation. When an adapter exception occurs, they roll back and, for inserts and copies,
 * remove the files they created. GetSystemStructure discards the in-memory tree and reloads it
 * from the database, so element references taken earlier stop belonging to the returned root.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Storage;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Data.Model.Exceptions.FileVisitor;
using System.Reflection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Settings;
using Studio.Data.Driver;
using System.Runtime.InteropServices;


namespace Studio.Data.Facade.StorageManager
{
    public class StorageManager
    {
        #region Private Data

        /// <summary>
        /// Root of the in-memory tree. GetSystemStructure empties and refills it,
        /// ReinitializeManager replaces it, and DeleteElement accepts only elements whose Storage
        /// is this exact object.
        /// </summary>
        private DataStorage storage;
        /// <summary>
        /// Assigned together with storage in both the constructor and ReinitializeManager, so it is
        /// always bound to the current root.
        /// </summary>
        private DatabaseAdapter dbAdapter;
        /// <summary>
        /// Created once in the constructor and reused by every later ReinitializeManager call.
        /// </summary>
        private FileSystemAdapter fileAdapter;
        private string storagePath;

        #endregion

        #region Public Properties

        public string StoragePath
        {
            get { return storagePath; }
        }

        public DataStorage Storage
        {
            get
            {
                return storage;
            }
        }

        #endregion

        #region Constructor Section

        public StorageManager(string path)
        {
            storagePath = path;
            // Must exist before InitializeStorage runs, because that method uses it to copy the
            // empty storage template when the file is missing. The database adapter is created
            // last because it needs the resulting root.
            fileAdapter = new FileSystemAdapter();
            storage = InitializeStorage();
            dbAdapter = new DatabaseAdapter(storage, GetApplicationProductVersion());
        }

        #endregion

        /// <summary>
        /// Attempt to initialize the storage again. This can be used when the current
        /// StorageManager has failed to initialize
        /// </summary>
        /// <param name="path">Path to storage</param>
        public void ReinitializeManager(string path)
        {
            // The constructor's file adapter is kept; only the root and its database adapter are
            // rebuilt. Elements taken from the previous root therefore fail DeleteElement's
            // storage check.
            storagePath = path;
            storage = InitializeStorage();
            dbAdapter = new DatabaseAdapter(storage, GetApplicationProductVersion());
        }

        #region Facade Methods

        /// <summary>
        /// Initializes the connection to the underlying physical storage.
        /// </summary>
        /// <returns></returns>
        public bool InitializeConnection()
        {
            try
            {
                dbAdapter.InitConnection();
            }
            catch (OleDbException ex)
            {
                // OLE DB failures report the message of the first entry in their error collection.
                // Every other failure is wrapped with its own message, so callers see only
                // DatabaseErrorException from InitConnection.
                throw new DatabaseErrorException(ex.Errors[0].Message, ex);
            }
            catch (Exception ex)
            {
                throw new DatabaseErrorException(ex.Message, ex);
            }

            // Reached only when InitConnection did not throw. Failure is signalled by the
            // exception, never by false.
            return true;
        }

        public void CloseConnection()
        {
            dbAdapter.CloseConnection();
        }

        public IElement GetSystemStructure()
        {
            // Elements from the previous load are disposed and detached first, and then the whole
            // tree is reloaded depth first from the database.
            CleanStorageData();
            PopulateElement(storage);
            return storage;
        }

        /// <summary>
        /// Adds & manages a copy of a given element - including its associated physical resources
        /// - under a specific parent.
        /// Note: in case when the element is either compatibility check fails between the element and its parent 
        /// or FileVisitorException has been thrown (could not copy physical resource) the database will be restored 
        /// to its initial state and no change will be applied.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="parent"></param>
        public void CopyElement(IElement element, IElement parent, bool overwriteFiles = false)
        {            
            // Works on a clone, so the source tree is left as it is. The clone is what gets
            // inserted, receives the copied files and is attached to parent.
            IDatabaseElement newElement = element.Clone() as IDatabaseElement;
            bool committed = false;

            Utilities.CheckInput(newElement);
            Utilities.CheckInput(parent);

            // ACUser elements skip this check. For them the later IsCompatible test can still
            // fail, and then a user is inserted into the database without being added to
            // parent.Elements.
            if (!(newElement is ACUser) && !parent.Elements.IsCompatible(newElement))
                throw new IncompatibleElementException(parent, newElement);

            try
            {
                dbAdapter.BeginTransaction();

                // A DataStorage parent is passed to the adapter as null, so direct children of the
                // root get no parent element.
                dbAdapter.Insert(newElement, parent is DataStorage ? null : parent as IDatabaseElement);

                //Insert just the record in the file.
                CopyFiles(element, newElement, parent, overwriteFiles);

                if (parent.Elements.IsCompatible(newElement))
                    parent.Elements.Add(newElement);

                dbAdapter.EndTransaction();
                // From here on, this element's own insert is committed. Exceptions from the
                // recursive child copies below still reach the handlers, but they then skip
                // rollback and file cleanup for this element, which stays in place.
                committed = true;
                var elementsToCopy = new List<IElement>();
                // For folders of type 2, every .sfd file is copied before the other files.
                // Insert(0) puts each later .sfd ahead of the earlier ones, so children a.sfd,
                // x.set, b.sfd are copied as b.sfd, a.sfd, x.set.
                if(element is DataFileFolder && (element as DataFileFolder).FolderTypeId == 2) {
                    foreach(DataFile elem in element.Elements) {
                        if(Path.GetExtension(elem.Name).ToLower() == ".sfd") {
                            elementsToCopy.Insert(0, elem);
                        } else {
                            elementsToCopy.Add(elem);
                        }
                    }
                }

                // Any other element, and a type 2 folder with no children, uses the original child
                // order.
                if(elementsToCopy.Count < 1) {
                    elementsToCopy.AddRange(element.Elements);
                }
                // Each child is copied under the new clone in its own transaction, which starts
                // after this element's transaction has ended.
                foreach(IElement elem in elementsToCopy.AsReadOnly()) {
                    CopyElement(elem, newElement, overwriteFiles);
                }
                }
            catch (DestinationPathIsTooLong ex)
            {
                // Rolls back without deleting any files and without checking the committed flag.
                HandleDbException(ex.ToString(), "DestinationPathIsTooLong");
                throw ex;
            }
            catch (DatabaseAdapterException ex)
            {
                if (!committed)
                {
                    HandleDbException(ex.ToString(), "DatabaseAdapterException");

                    // Deletes whatever CopyFiles put on disk for the clone. If that deletion
                    // fails, CleanupFiles throws a new FileVisitorException, which replaces the
                    // exception being handled.
                    CleanupFiles(newElement);
                }

                throw ex;
            }
            catch (FileVisitorException ex)
            {
                if (!committed)
                {
                    HandleDbException(ex.ToString(), "FileVisitorException");

                    CleanupFiles(newElement);
                }
                
                throw ex;
            }
        }

        /// <summary>
        /// Copies the source's physical entry to the clone's location, then its related files. A
        /// source that does not exist on disk is skipped entirely, and its related files are
        /// skipped with it.
        /// </summary>
        private void CopyFiles(IElement source, IDatabaseElement newElement, IElement parent, bool overwriteFiles)
        {
            if(!fileAdapter.Exists(source)) {
                return;
            }

            // when overwriting, do not copy the file(s) but delete them instead (if they do not exist yet, that is no problem when deleting)
            // this is necessary to overwrite full extended platform folders without loosing margins
            if(overwriteFiles && newElement is DataFile) {
                // This runs before the caller adds the clone to parent.Elements, so a match is an
                // element already under the parent with the same name and type. That element is
                // deleted from both database and disk through DeleteElement.
                var existingElement = StorageUtils.GetFirstMatchingElementByNameAndType(source.Name,
                    source.TypeId, parent.Elements);
                if (existingElement != null)
                {
                    DeleteElement(existingElement, true);
                }
                else if(fileAdapter.Exists(newElement)) {
                    // With no matching element, only a stray file already at the clone's location
                    // is removed from disk.
                    fileAdapter.Delete(newElement);
                }
            }

            fileAdapter.Copy(newElement, source.Parent, source);

            CopyRelatedFiles(source, newElement, overwriteFiles);
        }

        /// <summary>
        /// Copy possible files related to source that are related to the source (like a config file
        /// that could be placed in the HON directory structure) 
        /// </summary>
        /// <param name="source"></param>
        /// <param name="destination"></param>
        /// <param name="overwriteFiles"></param>
        private void CopyRelatedFiles(IElement source, IElement destination, bool overwriteFiles)
        {
            // Only copies from one DataFile to another have related files; folders and other
            // element types return at once.
            DataFile sourceFile = source as DataFile;
            DataFile destinationFile = destination as DataFile;
            if (destinationFile == null || sourceFile == null)
            {
                return;
            }

            // Any exception in this block is caught and ignored, so a failed related-file copy
            // never aborts or rolls back the main copy.
            try
            {
                // Both full paths are resolved from the elements, and the source's protocol type
                // is handed to the FilesManager along with the overwrite choice.
                string sourceFolder = FileUtilities.GetFullPath(sourceFile);
                string destinationFolder = FileUtilities.GetFullPath(destinationFile);

                var filesManager = new FilesManager();
                filesManager.RepairTypes();

                filesManager.CopyRelatedFiles(sourceFolder, destinationFolder, sourceFile.ProtocolType,
                    overwriteFiles, false);
            }
            catch (Exception ex)
            {
            }
        }
        
        /// <summary>
        /// Remove a given element - and its associated physical resources - from storage. 
        /// </summary>
        /// <param name="element"></param>
        public void DeleteElement(IElement element, bool removeFromDisk = true)
        {
            // Accepts only elements from this manager's current root; a null element or one from
            // another root raises ArgumentException.
            if (element == null || element.Storage != storage)
                throw new ArgumentException("element");

            try
            {
                // One transaction spans the whole subtree, so an adapter failure anywhere in
                // DeleteRecurent rolls back every record deleted so far. Files already removed
                // from disk are not restored.
                dbAdapter.BeginTransaction();

                DeleteRecurent(element, removeFromDisk);

                dbAdapter.EndTransaction();
            }
            catch (DatabaseAdapterException ex)
            {
                HandleDbException(ex.ToString(), "DatabaseAdapterException");
                throw ex;
            }
            catch (FileVisitorException ex)
            {
                HandleDbException(ex.ToString(), "FileVisitorException");
                throw ex;
            }
        }

        /// <summary>
        /// Check if storage contains a given element (by external id)
        /// </summary>
        /// <param name="element"></param>
        public bool ContainsElement(IElement element)
        {
            // Answered by the database adapter alone; the in-memory tree is not consulted.
            return dbAdapter.Contains(element);
        }

        public void InsertElement(IElement element, IElement parent)
        {
            // Unlike CopyElement, the given element itself is inserted and attached rather than a
            // clone, and its disk entry is created instead of copied.
            IDatabaseElement newElement = element as IDatabaseElement;

            Utilities.CheckInput(newElement);
            Utilities.CheckInput(parent);

            if (!(newElement is ACUser) && !parent.Elements.IsCompatible(newElement))
                throw new IncompatibleElementException(parent, newElement);

            try
            {
                dbAdapter.BeginTransaction();

                dbAdapter.Insert(newElement, parent is DataStorage ? null : (IDatabaseElement)parent);

                fileAdapter.Create(newElement);

                if (parent.Elements.IsCompatible(newElement))
                    parent.Elements.Add(newElement);

                dbAdapter.EndTransaction();

                // Add children to database
                foreach (IElement child in element.Elements.AsReadOnly)
                {
                    // Children are inserted after this element's transaction has ended. No
                    // committed flag is kept here, so an exception rethrown from a child's insert
                    // also runs this frame's handlers, which roll back and delete this element's
                    // files.
                    InsertElement(child, newElement);
                }
            }
            catch (DestinationPathIsTooLong ex)
            {
                HandleDbException(ex.ToString(), "DestinationPathIsTooLong");
                throw ex;
            }
            catch (DatabaseAdapterException ex)
            {
                HandleDbException(ex.ToString(), "DatabaseAdapterException");

                CleanupFiles(newElement);

                throw ex;
            }
            catch (FileVisitorException ex)
            {
                HandleDbException(ex.ToString(), "FileVisitorException");

                CleanupFiles(newElement);
                
                throw ex;
            }
        }

        public void UpdateElement(IElement shadowElement, IElement element)
        {
            if (shadowElement == null)
                throw new ArgumentNullException("elementShadow");

            if (element == null)
                throw new ArgumentNullException("element");

            // Shadow and element must have exactly the same runtime type. The shadow's Name is
            // taken as the current name on disk.
            if (shadowElement.GetType() != element.GetType())
                throw new ArgumentException();

            try
            {
                if ((element is IDatabaseElement) || (element is DataStorage))
                {
                    dbAdapter.BeginTransaction();

                    // Ordinary database elements are renamed on disk before the database update,
                    // inside the transaction. The comparison ignores case, so a change such as
                    // Plant to plant causes no rename.
                    if (!(element is DataStorage) && !string.Equals(shadowElement.Name, element.Name, StringComparison.OrdinalIgnoreCase))
                        fileAdapter.Rename(shadowElement, element.Name);

                    try
                    {
                        dbAdapter.Update(element);
                    }
                    catch (Exception ex)
                    {
                        HandleDbException(ex.ToString(), "UpdateElementException");
                        throw;
                    }

                    dbAdapter.EndTransaction();

                    // We have to do this because some elements are both
                    // descriptor and storage (like DataStorage) and they need
                    // to be renamed both in file and db; for simple database elements
                    // we rename to not lose time calling fileAdapater.Rename
                    if ((element is DataStorage) && (!string.Equals(shadowElement.Name, element.Name, StringComparison.OrdinalIgnoreCase)))
                        fileAdapter.Rename(shadowElement, element.Name);
                }
                else
                {
                    // Elements outside the database only get their disk entry renamed.
                    if (!string.Equals(shadowElement.Name, element.Name, StringComparison.OrdinalIgnoreCase))
                        fileAdapter.Rename(shadowElement, element.Name);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        private DataStorage InitializeStorage(string description = "")
        {
            // The storage name is the file name without its extension, so a path ending in
            // Plant.db gives Plant.
            string name = Path.GetFileNameWithoutExtension(storagePath);
            DataContainer container = new DataContainer(name, description);
            DataStorage newStorage = new DataStorage(name, description, storagePath, "*_*_*", container);

            // A missing storage file is created by copying the empty template, stamping it and
            // then creating its disk structure. An existing file is used as it is.
            if (!new System.IO.FileInfo(newStorage.Path).Exists)
            {
                fileAdapter.CopyStorage(StorageUtils.GetEmptyStoragePath(), newStorage);
                FileSystemAdapter.MarkStorageWithCurrentDateTime(newStorage);
                fileAdapter.Create(newStorage);
            }

            return newStorage;
        }

        private string GetApplicationProductVersion()
        {
            // The product version read from the executing assembly's file is handed to the
            // DatabaseAdapter.
            var fvi = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
            return fvi.ProductVersion;
        }

        private void CleanStorageData()
        {
            // Resets access-control data on the root, then disposes and removes every top-level
            // element. The root object itself is kept and reused.
            storage.ResetACData();

            foreach (var element in storage.Elements)
            {
                element.Dispose();
            }

            storage.Elements.Clear(); 
        }

        private void PopulateElement(IElement element)
        {
            try
            {
                // Each element loads its direct children in its own short transaction. The disk
                // structure for each child is created before that child's subtree is loaded.
                dbAdapter.BeginTransaction();

                dbAdapter.GetDatabaseElements(element, true);

                dbAdapter.EndTransaction();

                foreach (IElement child in element.Elements.AsReadOnly)
                {
                    fileAdapter.Create(child);
                    PopulateElement(child);
                }
            }
            catch (Exception ex)
            {
                HandleDbException(ex.ToString(), "PopulateElementException");
                throw;
            }
        }

        private void CleanupFiles(IElement element)
        {
            try
            {
                // Failures while removing files are rewrapped as FileVisitorException with a fixed
                // message, keeping the original as the inner exception.
                if (fileAdapter.Exists(element))
                    fileAdapter.Delete(element);
            }
            catch (FileVisitorException ex)
            {
                throw new FileVisitorException("Unable to restore data!", ex);
            }
            catch (ConsistencyException ex)
            {
                throw new FileVisitorException("Unable to restore data!", ex);
            }
        }

        private void HandleDbException(string message, string category)
        {
            // Only rolls back the adapter's open transaction.
            dbAdapter.RollbackTransaction();
        }

        private void DeleteRecurent(IElement element, bool removeFromDisk = true)
        {
            // DataFile elements are treated as leaves. For other elements the children are copied
            // into a list first, because each recursive call removes its child from the collection
            // being walked.
            if (!(element is DataFile))
            {
                List<IElement> children = new List<IElement>(element.Elements);
                foreach (IElement child in children)
                    DeleteRecurent(child, removeFromDisk);

                children.Clear();
            }
            
            // Children are handled before their parent, so database records are deleted bottom-up.
            // Elements that are not database elements only lose their disk entry and their parent
            // link.
            IDatabaseElement e = element as IDatabaseElement;
            if (e != null)
            {
                dbAdapter.Delete(e);
            }

            if(removeFromDisk) {
                fileAdapter.Delete(element);
            }

            // Remove association with parent
            if (element.Parent != null)
                element.Parent.Elements.Remove(element);
        }


        #endregion
    }
}
