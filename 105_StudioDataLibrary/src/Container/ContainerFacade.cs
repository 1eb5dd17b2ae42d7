using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using Studio.Data.Library.Storage;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Data.Model.Exceptions.FileVisitor;
using Studio.Logger;

namespace Studio.Data.Library.Container
{
    /// <summary>
    /// The data container of the application: its storages, each loaded one with its database
    /// adapter, and the element folders on disk kept in step with them. Element operations write
    /// the database of the element's storage while that storage is loaded; every operation raises
    /// its "-ing" event first, skips the change when a handler cancels it, and raises its "-ed"
    /// event with the same arguments afterwards.
    /// </summary>
    public class ContainerFacade : IContainerFacade
    {
        #region Private Fields
        private const string EMPTY_STORAGE_FOLDERNAME = "Database";
        // Jet's error "Not a valid password."
        private const string JET_INVALID_PASSWORD = "3031";

        private readonly DataContainer mContainer = new DataContainer();
        private readonly DatabaseAdapterCollection mAdapters = new DatabaseAdapterCollection();
        private readonly FileSystemAdapter mFileAdapter = new FileSystemAdapter();
        #endregion

        #region Public Properties
        public string AppVersion { get; set; }

        public DataContainer Container
        {
            get { return mContainer; }
        }

        public string ValidationSchema { get; set; }
        #endregion

        #region Events
        public event EventHandler<OperationEventArgs> ElementCopying;
        public event EventHandler<OperationEventArgs> ElementDeleted;
        public event EventHandler<OperationEventArgs> ElementDeleting;
        public event EventHandler<ElementExistsEventArgs> ElementExists;
        public event EventHandler<OperationEventArgs> ElementInserted;
        public event EventHandler<OperationEventArgs> ElementInserting;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdated;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdating;
        public event EventHandler<PasswordEventArgs> PasswordNeeded;
        public event EventHandler<OperationEventArgs> StorageCreated;
        public event EventHandler<OperationEventArgs> StorageLoaded;
        public event EventHandler<OperationEventArgs> StorageLoading;
        public event EventHandler<OperationEventArgs> StorageRemoved;
        public event EventHandler<OperationEventArgs> StorageUnloaded;
        public event EventHandler<OperationEventArgs> StorageUnloading;
        #endregion

        #region Storages

        /// <summary>
        /// Adds an existing storage file to the container, not loaded yet.
        /// </summary>
        /// <exception cref="ElementExistException">A storage with this name is in the container.</exception>
        /// <exception cref="FileExistException">The file is already attached.</exception>
        public DataStorage AttachStorage(string name, string description, string path, string password)
        {
            CheckStorageIsNew(name, path);

            DataStorage storage = new DataStorage(name, description, path, password, null);
            mContainer.Elements.Add(storage);

            Raise(StorageCreated, new OperationEventArgs(storage));
            return storage;
        }

        /// <summary>
        /// Creates the storage file and its folder and adds the storage to the container.
        /// </summary>
        public DataStorage CreateStorage(string name, string description, string path, string password)
        {
            CheckStorageIsNew(name, path);

            // The container is its parent already, as the storage record's update asks for one.
            DataStorage storage = CreateStorageDB(new DataStorage(name, description, path, password, mContainer));
            mContainer.Elements.Add(storage);

            Raise(StorageCreated, new OperationEventArgs(storage));
            return storage;
        }

        /// <summary>
        /// Creates the storage file from the empty template, with its folder, and writes the
        /// storage's name and description into it.
        /// </summary>
        public DataStorage CreateStorageDB(DataStorage storage)
        {
            Utilities.CheckInput(storage);

            string emptyStoragePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, EMPTY_STORAGE_FOLDERNAME,
                                                   string.Format("{0}.mdb", Studio.Settings.Properties.Settings.Default.MinDBVersion));
            mFileAdapter.CopyStorage(emptyStoragePath, storage);
            FileSystemAdapter.MarkStorageWithCurrentDateTime(storage);
            mFileAdapter.Create(storage);

            // The storage record is updated on its own connection, closed again at the end.
            using (DatabaseAdapter adapter = new DatabaseAdapter(storage, AppVersion))
            {
                OpenConnection(adapter);
                adapter.BeginTransaction();
                adapter.Update(storage);
                adapter.EndTransaction();
            }
            return storage;
        }

        /// <summary>
        /// Opens the storage database and reads the whole structure below the storage, creating
        /// the missing element folders.
        /// </summary>
        /// <exception cref="FileNotExistException">The storage file is not on disk.</exception>
        public void LoadStorage(DataStorage storage)
        {
            Utilities.CheckInput(storage);

            if (!System.IO.File.Exists(storage.Path))
            {
                throw new FileNotExistException(storage.Path);
            }

            OperationEventArgs args = new OperationEventArgs(storage);
            Raise(StorageLoading, args);
            if (!args.Canceled)
            {
                if (!mContainer.Elements.Contains(storage))
                {
                    mContainer.Elements.Add(storage);
                }

                DatabaseAdapter adapter = new DatabaseAdapter(storage, AppVersion);
                try
                {
                    OpenConnection(adapter);
                    CleanStorageData(storage);
                    mFileAdapter.Create(storage);
                    PopulateElement(adapter, storage);
                }
                catch (Exception)
                {
                    adapter.Dispose();
                    CleanStorageData(storage);
                    throw;
                }

                mAdapters.Add(adapter);
                storage.IsLoaded = true;
            }
            Raise(StorageLoaded, args);
        }

        /// <summary>
        /// Closes the storage database and drops the structure below the storage.
        /// </summary>
        public void UnloadStorage(DataStorage storage)
        {
            Utilities.CheckInput(storage);

            OperationEventArgs args = new OperationEventArgs(storage);
            Raise(StorageUnloading, args);
            if (!args.Canceled)
            {
                if (mAdapters.Contains(storage.Path))
                {
                    mAdapters[storage.Path].Dispose();
                    mAdapters.Remove(storage.Path);
                }

                CleanStorageData(storage);
                storage.Logout();
                storage.IsLoaded = false;
            }
            Raise(StorageUnloaded, args);
        }

        /// <summary>
        /// Takes the storage out of the container, unloading it first; its files stay on disk.
        /// </summary>
        public void RemoveStorage(DataStorage storage)
        {
            Utilities.CheckInput(storage);

            if (storage.IsLoaded)
            {
                UnloadStorage(storage);
            }

            mContainer.Elements.Remove(storage);
            Raise(StorageRemoved, new OperationEventArgs(storage));
        }

        /// <summary>
        /// Removes the storage from the container and deletes its file and folder.
        /// </summary>
        /// <exception cref="StorageIOException">The file or folder could not be deleted.</exception>
        public void DeleteStorage(DataStorage storage)
        {
            RemoveStorage(storage);

            try
            {
                mFileAdapter.Delete(storage);
            }
            catch (Exception ex)
            {
                throw new StorageIOException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Renames the storage file and its folder to the new label. The storage is expected to be
        /// unloaded; false tells that the files could not be renamed.
        /// </summary>
        public bool RenameStorage(DataStorage storage, string newLabel)
        {
            Utilities.CheckInput(storage);

            DataStorage shadow = (DataStorage)storage.Clone();
            string newPath = Path.Combine(Path.GetDirectoryName(storage.Path), newLabel + Path.GetExtension(storage.Path));
            try
            {
                System.IO.File.Move(storage.Path, newPath);
                storage.Name = newLabel;
                storage.Path = newPath;

                // The folder is renamed from the shadow, which still holds the old name and path.
                Update(shadow, storage);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);

                // The file goes back under its old name when the folder could not follow it.
                if (storage.Path != shadow.Path && System.IO.File.Exists(storage.Path))
                {
                    System.IO.File.Move(storage.Path, shadow.Path);
                }
                storage.Name = shadow.Name;
                storage.Path = shadow.Path;
                return false;
            }
            return true;
        }

        /// <summary>
        /// Logs the user into the storage; a user the storage does not know stays anonymous.
        /// </summary>
        public void LoginStorage(DataStorage storage, ACUser acuser)
        {
            Utilities.CheckInput(storage);

            storage.ACLoggedUser = acuser;
        }

        /// <summary>
        /// Removes every storage from the container.
        /// </summary>
        public void Clear()
        {
            foreach (IElement element in new List<IElement>(mContainer.Elements))
            {
                RemoveStorage((DataStorage)element);
            }
        }

        #endregion

        #region Elements

        public void Insert(IDatabaseElement element, IElement parent)
        {
            Utilities.CheckInput(element);
            Utilities.CheckInput(parent);

            if (!(element is ACUser) && !parent.Elements.IsCompatible(element))
            {
                throw new IncompatibleElementException(parent, element);
            }

            OperationEventArgs args = new OperationEventArgs(element);
            Raise(ElementInserting, args);
            if (!args.Canceled)
            {
                args.Canceled = !ResolveName(element, parent);
            }
            if (!args.Canceled)
            {
                InsertRecurent(GetAdapter(parent), element, parent);
            }
            Raise(ElementInserted, args);
        }

        public IElement Copy(IDatabaseElement element, IElement newParent)
        {
            Utilities.CheckInput(element);
            Utilities.CheckInput(newParent);

            OperationEventArgs args = new OperationEventArgs(element);
            Raise(ElementCopying, args);
            if (args.Canceled)
            {
                return null;
            }

            IDatabaseElement copy = (IDatabaseElement)element.Clone();
            if (!ResolveName(copy, newParent))
            {
                return null;
            }

            CopyRecurent(GetAdapter(newParent), element, copy, newParent);

            Raise(ElementInserted, new OperationEventArgs(copy));
            return copy;
        }

        /// <summary>
        /// Moves the element with its folder under the new parent: the element leaves its old
        /// place (delete events) and appears in the new one (inserted event).
        /// </summary>
        public IElement Move(IDatabaseElement element, IElement newParent)
        {
            Utilities.CheckInput(element);
            Utilities.CheckInput(newParent);

            if (!newParent.Elements.IsCompatible(element))
            {
                throw new IncompatibleElementException(newParent, element);
            }

            OperationEventArgs args = new OperationEventArgs(element);
            Raise(ElementDeleting, args);
            if (!args.Canceled)
            {
                args.Canceled = !ResolveName(element, newParent);
            }
            if (!args.Canceled)
            {
                DatabaseAdapter adapter = GetAdapter(newParent);
                IElement oldParent = element.Parent;
                string oldPath = GetFullPath(element);
                try
                {
                    BeginTransaction(adapter);

                    element.Parent = newParent;
                    if (adapter != null)
                    {
                        adapter.Update(element);
                    }
                    MovePath(oldPath, GetFullPath(element));

                    oldParent.Elements.Remove(element);
                    newParent.Elements.Add(element);

                    EndTransaction(adapter);
                }
                catch (DatabaseAdapterException)
                {
                    element.Parent = oldParent;
                    RollbackTransaction(adapter);
                    throw;
                }
                catch (FileVisitorException)
                {
                    element.Parent = oldParent;
                    RollbackTransaction(adapter);
                    throw;
                }
            }
            Raise(ElementDeleted, args);

            if (!args.Canceled)
            {
                Raise(ElementInserted, new OperationEventArgs(element));
            }
            return element;
        }

        /// <summary>
        /// Deletes the element with everything below it; when it was the default among its
        /// siblings, the next one becomes the default.
        /// </summary>
        public void Delete(IElement element, bool removeFromDisk = true)
        {
            Utilities.CheckInput(element);

            OperationEventArgs args = new OperationEventArgs(element);
            Raise(ElementDeleting, args);
            if (!args.Canceled)
            {
                IIsDefault flag = element as IIsDefault;
                IElement nextDefault = flag != null && flag.IsDefault ? GetNextDefaultElement(element) : null;

                DatabaseAdapter adapter = GetAdapter(element);
                try
                {
                    BeginTransaction(adapter);
                    DeleteRecurent(adapter, element, removeFromDisk);
                    EndTransaction(adapter);
                }
                catch (DatabaseAdapterException)
                {
                    RollbackTransaction(adapter);
                    throw;
                }
                catch (FileVisitorException)
                {
                    RollbackTransaction(adapter);
                    throw;
                }

                if (nextDefault != null)
                {
                    ChangeDefaultElement(null, nextDefault);
                }
            }
            Raise(ElementDeleted, args);
        }

        /// <summary>
        /// Updates the element from its shadow (its state before the change); a new name renames
        /// its folder or file on disk.
        /// </summary>
        public void Update(IElement elementShadow, IElement element)
        {
            if (elementShadow == null)
            {
                throw new ArgumentNullException("elementShadow");
            }

            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            UpdateOperationEventArgs args = new UpdateOperationEventArgs(elementShadow, element);
            Raise(ElementUpdating, args);
            if (!args.Canceled)
            {
                DatabaseAdapter adapter = GetAdapter(element);
                try
                {
                    BeginTransaction(adapter);

                    // A change of letter case alone never renames on disk.
                    if (!string.Equals(elementShadow.Name, element.Name, StringComparison.OrdinalIgnoreCase))
                    {
                        // A storage's folder is named after its database file, not its label; once
                        // RenameStorage has moved it with the file, the shadow's folder is gone.
                        DataStorage storage = element as DataStorage;
                        if (storage == null || mFileAdapter.Exists(elementShadow))
                        {
                            mFileAdapter.Rename(elementShadow, storage == null ? element.Name : Path.GetFileName(FileSystemAdapter.GetStorageDataFolderPath(storage)));
                        }
                    }

                    if (adapter != null)
                    {
                        adapter.Update(element);
                    }
                    EndTransaction(adapter);
                }
                catch (DatabaseAdapterException)
                {
                    RollbackTransaction(adapter);
                    throw;
                }
                catch (FileVisitorException)
                {
                    RollbackTransaction(adapter);
                    throw;
                }
            }
            Raise(ElementUpdated, args);
        }

        /// <summary>
        /// Nothing here validates an update, so this is the plain update.
        /// </summary>
        public void UpdateAsync(IElement elementShadow, IElement element)
        {
            Update(elementShadow, element);
        }

        public void RaiseUpdateEvent(IElement element)
        {
            Raise(ElementUpdated, new UpdateOperationEventArgs(element, element));
        }

        /// <summary>
        /// Clears the default flag of the old default (if any) and sets it on the new one, storing
        /// both.
        /// </summary>
        public bool ChangeDefaultElement(IElement oldDefault, IElement newDefault)
        {
            IIsDefault newFlag = newDefault as IIsDefault;
            if (newFlag == null || oldDefault == newDefault)
            {
                return false;
            }

            IIsDefault oldFlag = oldDefault as IIsDefault;
            if (oldFlag != null)
            {
                oldFlag.IsDefault = false;
                Update(oldDefault, oldDefault);
            }

            newFlag.IsDefault = true;
            Update(newDefault, newDefault);
            return true;
        }

        /// <summary>
        /// The default among the element's children, or null.
        /// </summary>
        public IElement GetDefaultElement(IElement element)
        {
            Utilities.CheckInput(element);

            IHasDefault collection = element.Elements as IHasDefault;
            return collection == null ? null : collection.DefaultElement;
        }

        /// <summary>
        /// The first sibling of the element of its type that can carry the default flag, or null.
        /// </summary>
        public IElement GetNextDefaultElement(IElement element)
        {
            Utilities.CheckInput(element);

            if (element.Parent == null)
            {
                return null;
            }

            foreach (IElement sibling in element.Parent.Elements.AsReadOnly)
            {
                if (sibling != element && sibling is IIsDefault && sibling.GetType() == element.GetType())
                {
                    return sibling;
                }
            }
            return null;
        }

        public bool Contains(IElement element)
        {
            if (element == null)
            {
                return false;
            }

            return element == mContainer || ContainsRecurrence(element, mContainer);
        }

        public IElement FindByPath(string path)
        {
            foreach (IElement storage in mContainer.Elements.AsReadOnly)
            {
                IElement element = FindByPath(path, storage);
                if (element != null)
                {
                    return element;
                }
            }
            return null;
        }

        /// <summary>
        /// The element's place on disk: the folder beside the storage file, then the names of
        /// the parents below the storage, separated by backslashes.
        /// </summary>
        public string GetFullPath(IElement element)
        {
            return FileSystemAdapter.GetPath(element);
        }

        #endregion

        #region Private Methods

        private void Raise<T>(EventHandler<T> handler, T args) where T : EventArgs
        {
            if (handler != null)
            {
                handler(this, args);
            }
        }

        private void CheckStorageIsNew(string name, string path)
        {
            foreach (DataStorage storage in mContainer.Elements)
            {
                if (string.Equals(storage.Name, name, StringComparison.CurrentCultureIgnoreCase))
                {
                    throw new ElementExistException(name);
                }

                if (string.Equals(storage.Path, path, StringComparison.OrdinalIgnoreCase))
                {
                    throw new FileExistException(path);
                }
            }
        }

        /// <summary>
        /// Opens the adapter's connection; when the database refuses it, the password is asked
        /// for (PasswordNeeded) and the opening is tried again until the request is canceled.
        /// </summary>
        private void OpenConnection(DatabaseAdapter adapter)
        {
            while (true)
            {
                try
                {
                    adapter.InitConnection();
                    return;
                }
                catch (OleDbException ex)
                {
                    if (ex.Errors.Count == 0 || ex.Errors[0].SQLState != JET_INVALID_PASSWORD)
                    {
                        throw new DatabaseErrorException(ex.Message, ex);
                    }

                    PasswordEventArgs args = new PasswordEventArgs(adapter.Storage.Path, adapter.Storage.Password);
                    Raise(PasswordNeeded, args);
                    if (PasswordNeeded == null || args.Canceled)
                    {
                        throw new DatabaseErrorException(ex.Message, ex);
                    }
                    adapter.Storage.Password = args.Password;
                }
                catch (Exception ex)
                {
                    throw new DatabaseErrorException(ex.Message, ex);
                }
            }
        }

        /// <summary>
        /// The adapter of the element's storage while that storage is loaded, else null.
        /// </summary>
        private DatabaseAdapter GetAdapter(IElement element)
        {
            DataStorage storage = element.Storage as DataStorage;
            if (storage == null || !mAdapters.Contains(storage.Path))
            {
                return null;
            }
            return mAdapters[storage.Path];
        }

        private static void BeginTransaction(DatabaseAdapter adapter)
        {
            if (adapter != null)
            {
                adapter.BeginTransaction();
            }
        }

        private static void EndTransaction(DatabaseAdapter adapter)
        {
            if (adapter != null)
            {
                adapter.EndTransaction();
            }
        }

        private static void RollbackTransaction(DatabaseAdapter adapter)
        {
            if (adapter != null)
            {
                adapter.RollbackTransaction();
            }
        }

        /// <summary>
        /// While the parent holds an element of the same name, ElementExists asks for another
        /// name; false when the request is canceled.
        /// </summary>
        private bool ResolveName(IElement element, IElement parent)
        {
            while (DatabaseAdapter.ContainsName(element.Name, parent))
            {
                if (ElementExists == null)
                {
                    throw new ElementExistException(element.Name);
                }

                ElementExistsEventArgs args = new ElementExistsEventArgs(element);
                Raise(ElementExists, args);
                if (args.Canceled)
                {
                    return false;
                }

                element.Name = args.Name;
                element.Description = args.Description ?? element.Description;
            }
            return true;
        }

        private void InsertRecurent(DatabaseAdapter adapter, IElement element, IElement parent)
        {
            IDatabaseElement newElement = element as IDatabaseElement;
            Utilities.CheckInput(newElement);

            try
            {
                BeginTransaction(adapter);

                newElement.Parent = parent;
                if (adapter != null)
                {
                    adapter.Insert(newElement, parent is DataStorage ? null : parent as IDatabaseElement);
                }

                mFileAdapter.Create(newElement);

                if (!parent.Elements.Contains(newElement) && parent.Elements.IsCompatible(newElement))
                {
                    parent.Elements.Add(newElement);
                }

                EndTransaction(adapter);
            }
            catch (DatabaseAdapterException)
            {
                RollbackTransaction(adapter);
                CleanupFiles(newElement);
                throw;
            }
            catch (FileVisitorException)
            {
                RollbackTransaction(adapter);
                CleanupFiles(newElement);
                throw;
            }

            foreach (IElement child in newElement.Elements.AsReadOnly)
            {
                InsertRecurent(adapter, child, newElement);
            }
        }

        private void CopyRecurent(DatabaseAdapter adapter, IElement source, IDatabaseElement copy, IElement parent)
        {
            if (!(copy is ACUser) && !parent.Elements.IsCompatible(copy))
            {
                throw new IncompatibleElementException(parent, copy);
            }

            try
            {
                BeginTransaction(adapter);

                copy.Parent = parent;
                if (adapter != null)
                {
                    adapter.Insert(copy, parent is DataStorage ? null : parent as IDatabaseElement);
                }

                if (mFileAdapter.Exists(source))
                {
                    mFileAdapter.Copy(copy, source.Parent, source);
                }

                parent.Elements.Add(copy);

                EndTransaction(adapter);
            }
            catch (DatabaseAdapterException)
            {
                RollbackTransaction(adapter);
                CleanupFiles(copy);
                throw;
            }
            catch (FileVisitorException)
            {
                RollbackTransaction(adapter);
                CleanupFiles(copy);
                throw;
            }

            foreach (IElement child in source.Elements.AsReadOnly)
            {
                CopyRecurent(adapter, child, (IDatabaseElement)child.Clone(), copy);
            }
        }

        private void DeleteRecurent(DatabaseAdapter adapter, IElement element, bool removeFromDisk)
        {
            if (!(element is DataFile))
            {
                // Over a copy, since each child leaves its parent's collection.
                foreach (IElement child in new List<IElement>(element.Elements))
                {
                    DeleteRecurent(adapter, child, removeFromDisk);
                }
            }

            IDatabaseElement databaseElement = element as IDatabaseElement;
            if (adapter != null && databaseElement != null)
            {
                adapter.Delete(databaseElement);
            }

            if (removeFromDisk)
            {
                mFileAdapter.Delete(element);
            }

            if (element.Parent != null)
            {
                element.Parent.Elements.Remove(element);
            }
        }

        private void CleanupFiles(IElement element)
        {
            if (element.Storage != null && mFileAdapter.Exists(element))
            {
                mFileAdapter.Delete(element);
            }
        }

        private static void MovePath(string oldPath, string newPath)
        {
            try
            {
                if (Directory.Exists(oldPath))
                {
                    Directory.Move(oldPath, newPath);
                }
                else if (System.IO.File.Exists(oldPath))
                {
                    System.IO.File.Move(oldPath, newPath);
                }
            }
            catch (IOException ex)
            {
                throw new FileVisitorException(ex.Message, ex);
            }
            catch (UnauthorizedAccessException ex)
            {
                throw new FileVisitorException(ex.Message, ex);
            }
        }

        private void PopulateElement(DatabaseAdapter adapter, IElement element)
        {
            try
            {
                adapter.BeginTransaction();
                adapter.GetDatabaseElements(element, true);
                adapter.EndTransaction();
            }
            catch (Exception)
            {
                adapter.RollbackTransaction();
                throw;
            }

            foreach (IElement child in element.Elements.AsReadOnly)
            {
                mFileAdapter.Create(child);
                PopulateElement(adapter, child);
            }
        }

        private static void CleanStorageData(DataStorage storage)
        {
            storage.ResetACData();

            foreach (IElement element in storage.Elements)
            {
                element.Dispose();
            }

            storage.Elements.Clear();
        }

        private static bool ContainsRecurrence(IElement element, IElement parent)
        {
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

        private static IElement FindByPath(string path, IElement element)
        {
            if (string.Equals(FileSystemAdapter.GetPath(element), path, StringComparison.OrdinalIgnoreCase))
            {
                return element;
            }

            foreach (IElement child in element.Elements.AsReadOnly)
            {
                IElement found = FindByPath(path, child);
                if (found != null)
                {
                    return found;
                }
            }
            return null;
        }

        #endregion
    }
}
