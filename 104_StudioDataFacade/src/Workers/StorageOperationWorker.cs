/*
 * Runs one storage action on a background worker: the Operation value chosen at construction
 * picks, in OnDoWork, a routine that loads, unloads, deletes, removes, attaches, creates, exports,
 * imports, compacts or reloads a storage through the data facade's main container. Each routine
 * posts progress text with ChangeMessage, asks questions through WaitForUserChoice, and leaves its
 * outcome in Succeeded, which OnDoWork first resets to false. Export, compact and reload wrap
 * their work between an unload and a load. A load that meets an older database version can back it
 * up, convert it, detach it and reattach it before loading again. Device validation after a
 * successful load can raise a flag that OnRunWorkerCompleted turns into a warning status.
 */
using Melrovex.Globalization;
using SevenZip;
using Studio.Data.Converter;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.Database;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Data.Model.Exceptions.FileVisitor;
using Studio.Logger;
using Studio.Settings.Properties;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Security.Principal;
using System.Text;
using System.Windows.Forms;
using LibStorageProxy = Studio.Data.Library.StorageProxy;
using Studio.Data.Library;
using Studio.Data.Library.Device;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Inputs live in properties set by one of four constructors, and which ones matter depends on
    /// Operation: name, path, description and password feed Attach and New, the proxy feeds most
    /// other operations, and the import/export paths feed Import and Export.
    /// </summary>
    public class StorageOperationWorker : BackgroundOperation
    {
        #region Supporting Types

        /// <summary>
        /// Selects the private routine OnDoWork runs. Remove and RemoveWithoutQuestion share one
        /// routine and differ only in whether a confirmation dialog is shown.
        /// </summary>
        public enum StorageOperation
        {
            Load,
            Unload,
            Delete,
            Remove,
            RemoveWithoutQuestion,
            Attach,
            New,
            Export,
            Import,
            Compact,
            Reload,
        }

        #endregion

        #region Constructors
        /// <summary>
        /// Supplies the name, description, path and password that AttachStorage and NewStorage
        /// read. ElementProxy stays null with this constructor, so the proxy-based operations
        /// return at their null check with Succeeded false.
        /// </summary>
        public StorageOperationWorker(IDataFacade dataFacade, string storageName, string storageDescription, string storagePath, string storagePassword, StorageOperation operation)
        {
            StorageName = storageName;
            StoragePath = storagePath;
            StorageDescription = storageDescription;
            StoragePassword = storagePassword;
            Operation = operation;
            DataFacade = dataFacade;
        }

        /// <summary>
        /// Description and password become string.Empty rather than null when attach or create
        /// passes them on.
        /// </summary>
        public StorageOperationWorker(IDataFacade dataFacade, string storageName, string storagePath, StorageOperation operation)
            : this(dataFacade, storageName, string.Empty, storagePath, string.Empty, operation)
        {
        }

        /// <summary>
        /// Without a proxy, LoadStorage loads this Storage object directly, while unload, delete,
        /// remove, compact and validation return at their null-proxy check.
        /// </summary>
        public StorageOperationWorker(IDataFacade dataFacade, DataStorage element, StorageOperation operation)
        {
            DataFacade = dataFacade;
            Operation = operation;
            ElementProxy = null;
            Storage = element;
        }

        /// <summary>
        /// LoadStorage takes ElementProxy.TypedData as the storage to load, and the other
        /// proxy-based routines read its name, path and database name.
        /// </summary>
        public StorageOperationWorker(IDataFacade dataFacade, LibStorageProxy elementProxy, StorageOperation operation)
        {
            Operation = operation;
            DataFacade = dataFacade;
            ElementProxy = elementProxy;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Archive that ImportStorage extracts; import returns without work when this is null or
        /// empty.
        /// </summary>
        public string ImportSourcePath { get; set; }

        /// <summary>
        /// Archive-relative name of the first extracted entry whose extension matches the current
        /// or old storage extension, trimmed. It is reset to null at the start of every import, so
        /// it stays null when nothing matched.
        /// </summary>
        public string ImportedDBFile { get; private set; }

        /// <summary>
        /// Shared by import and export: the folder extracted into on import, and the archive file
        /// written, and deleted again on failure, on export.
        /// </summary>
        public string ImportExportPath { get; set; }

        public StorageOperation Operation { get; set; }

        private IDataFacade DataFacade { get; set; }

        /// <summary>
        /// Set by the third constructor, or by AttachStorage and NewStorage from the container's
        /// return value. LoadStorage falls back to it only when ElementProxy is null.
        /// </summary>
        public DataStorage Storage { get; private set; }

        private LibStorageProxy ElementProxy { get; set; }

        private string StorageName { get; set; }

        private string StoragePath { get; set; }

        private string StorageDescription { get; set; }

        private string StoragePassword { get; set; }

        /// <summary>
        /// Raised by ValidateSupportForAllDevices; OnRunWorkerCompleted reads it to switch the
        /// final status to a warning.
        /// </summary>
        private bool DeviceIsNotSupported { get; set; }
        #endregion

        #region Methods Overriden

        /// <summary>
        /// Resetting Succeeded before dispatch means a routine that returns at a guard (null proxy,
        /// empty name or path) reports failure. An Operation value missing from the switch runs
        /// nothing and also leaves Succeeded false.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            switch (Operation)
            {
                case StorageOperation.Load:
                    LoadStorage();
                    break;
                case StorageOperation.Unload:
                    UnloadStorage();
                    break;
                case StorageOperation.Remove:
                    RemoveStorage();
                    break;
                case StorageOperation.RemoveWithoutQuestion:
                    RemoveStorage(false);
                    break;
                case StorageOperation.Delete:
                    DeleteStorage();
                    break;
                case StorageOperation.Attach:
                    AttachStorage();
                    break;
                case StorageOperation.New:
                    NewStorage();
                    break;
                case StorageOperation.Export:
                    ExportStorage();
                    break;
                case StorageOperation.Import:
                    ImportStorage();
                    break;
                case StorageOperation.Compact:
                    CompactStorage();
                    break;
                case StorageOperation.Reload:
                    ReloadStorage();
                    break;
            }
        }

        /// <summary>
        /// The final message and status are replaced only when the run was not cancelled and
        /// validation raised the flag. The finally block makes sure the base completion logic runs
        /// even if building that message throws.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (!Canceled)
                {
                    if (DeviceIsNotSupported)
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.Append(LanguageResources.GetString("AtLeastOneDeviceIsNotFullySupported"));
                        sb.AppendLine();
                        sb.Append(LanguageResources.GetString("UseShowDetailsToGetOperationDetails"));

                        ChangeMessage(sb.ToString());
                        Status = BackgroundOperationStatus.SuccessWithWarning;
                    }
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Loads the proxy's storage or, without a proxy, Storage, then sets Succeeded from
        /// IsLoaded, updates the recent-systems list and validates devices. Every load failure
        /// except a convertible version mismatch detaches the storage from the container and
        /// returns with Succeeded false.
        /// </summary>
        private void LoadStorage()
        {
            // With a proxy whose data is not loaded this always proceeds. Otherwise it proceeds
            // only when Storage is non-null and not yet loaded, and returns without touching
            // Succeeded.
            if (ElementProxy == null || ElementProxy.TypedData.IsLoaded == true)
            {
                if (Storage == null || Storage.IsLoaded == true)
                    return;
            }

            // Whenever a proxy is present, its data takes precedence over Storage.
            DataStorage storage = ElementProxy == null ? Storage : ElementProxy.TypedData;
            ChangeMessage(string.Format(LanguageResources.CultureInformation, "{0}: {1}...", LanguageResources.GetString("LoadSystem"), (storage == null ? string.Empty : storage.Path)));
            try
            {
                DataFacade.MainContainer.LoadStorage(storage);
                if (ElementProxy == null)
                    DataFacade.SelectedElement = ElementProxy;
            }
            catch (FileNotExistException ex)
            {
                // The storage's file is not at its recorded location, so the storage is detached
                // and the message names the path carried by the exception.
                Succeeded = false;
                RemoveStorageWithoutQuestion();

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat(LanguageResources.CultureInformation, "{0}.{1}", LanguageResources.GetString("OperationFail"), Environment.NewLine);
                sb.AppendFormat(LanguageResources.CultureInformation, LanguageResources.GetString("TheStorageFileHasBeenMoved"), ex.Path);

                ChangeMessage(sb.ToString());
                return;
            }
            catch (DatabaseVersionException ex)
            {
                // Conversion is offered only when StorageUtils reports a route from the found
                // version to the expected one. If there is none, or the user declines, the method
                // returns with Succeeded false and, unlike the other handlers, leaves the storage
                // in the container.
                Succeeded = false;

                // The manager is built on the storage's file path and supplies the backup name,
                // the data folder, the conversion target and the connection for the configuration
                // update.
                StorageManager.StorageManager sManager = new StorageManager.StorageManager(storage.Path);
                if (StorageUtils.IsConvertable(ex.ExistVersion, ex.ExpectedVersion) == true)
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendFormat(LanguageResources.CultureInformation, LanguageResources.GetString("TheSystemDatabaseVersionMustBe"), StorageUtils.GetVersionStringFromDatabaseVersion(ex.Message));
                    sb.AppendLine();
                    sb.AppendFormat(LanguageResources.CultureInformation, "{0}?", LanguageResources.GetString("DoYouWantToConvertDatabase"));

                    if (WaitForUserChoice(sb.ToString(), BackgroundChoiceButtons.YesNo) == DialogResult.Yes)
                    {
                        bool backupCreated = false;
                        // The backup archive sits beside the storage file: the storage path, an
                        // underscore, the current time in the pattern shown, and the archive
                        // extension from settings.
                        string backupStorageFileName = string.Format("{0}_{1:yyyyddMMHHmmss}.{2}", sManager.StoragePath, DateTime.Now, Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive);
                        // A failed or throwing backup does not stop the conversion; backupCreated
                        // stays false, which later suppresses the offer to delete the backup.
                        try
                        {
                            string backupStorageFolder = Path.Combine(Path.GetDirectoryName(sManager.StoragePath), StorageUtils.GetStorageDataFolderName(sManager.StoragePath));
                            ChangeMessage(LanguageResources.GetString("CreatingBackup") + "...");
                            backupCreated = StorageUtils.ZipStorage(backupStorageFileName, backupStorageFolder, Path.GetFileName(sManager.StoragePath));
                            if (backupCreated)
                                ChangeMessage(LanguageResources.GetString("StudioSystemBackupCreatedAt") + ": " + backupStorageFileName + ".");
                            else
                                ChangeMessage(LanguageResources.GetString("StudioSystemBackupOperationFailed") + ".");
                        }
                        catch
                        {
                            ChangeMessage(LanguageResources.GetString("StudioSystemBackupOperationFailed") + ".");
                        }

                        ChangeMessage(LanguageResources.GetString("ConvertingDatabase") + "...");
                        // If conversion returns false, the catch block ends without returning, so
                        // control reaches the IsLoaded check below, which reports OperationFail
                        // when the storage is still not loaded.
                        if (StorageUtils.ConvertDatabase(sManager, ex.ExistVersion, ex.ExpectedVersion) == true)
                        {
                            // Deleting the backup is offered only after a successful conversion
                            // that produced one; a failed delete is ignored and the archive stays
                            // on disk.
                            if (backupCreated)
                                if (WaitForUserChoice(LanguageResources.GetString("StudioSystemUpgradeSuccessful") + "." + Environment.NewLine + LanguageResources.GetString("DoYouWantToRemoveStudioSystemBackupArchiveFile") + "?", BackgroundChoiceButtons.YesNoEx) == DialogResult.Yes)
                                {
                                    try
                                    {
                                        System.IO.File.Delete(backupStorageFileName);
                                    }
                                    catch (Exception)
                                    {

                                    }
                                }

                            // The configuration update needs an open connection on the converted
                            // database: it is opened, the update applied with the source versions
                            // along the conversion route and the facade's drivers, then closed
                            // before the storage is detached.
                            sManager.InitializeConnection();
                            ChangeMessage(LanguageResources.GetString("UpdatingConfiguration") + "...");
                            StorageUtils.UpdateConvertedDatabase(sManager, StorageUtils.GetConvertableSrcDBVersions(ex.ExistVersion, ex.ExpectedVersion), DataFacade.Drivers);
                            sManager.CloseConnection();
                            RemoveStorageWithoutQuestion();


                            // The storage is detached above and reattached with these values, so
                            // the container picks up the converted file. The name is the file name
                            // without its extension, and the path is the manager's storage path.
                            StorageName = Path.GetFileNameWithoutExtension(sManager.StoragePath);
                            StoragePath = sManager.StoragePath;
                            StoragePassword = "*_*_*";

                            AttachStorage();

                            // AttachStorage sets Storage only on success. In that case the new
                            // proxy is looked up in the facade and LoadStorage runs again with it,
                            // and that second call decides Succeeded. If the attach fails,
                            // Succeeded stays false as AttachStorage left it.
                            if (Storage != null)
                            {
                                ElementProxy = DataFacade.Proxies[Storage] as LibStorageProxy;
                                LoadStorage();
                            }
                            return;
                        }
                    }
                    else
                    {
                        return;
                    }
                }
                else
                {
                    return;
                }
            }
            catch (DatabaseApplicationException ex)
            {
                // Like the other handlers below, this one detaches the storage, logs the exception
                // and posts two messages. RemoveStorageWithoutQuestion does nothing without a
                // proxy, so a storage loaded directly from Storage stays attached.
                Succeeded = false;
                RemoveStorageWithoutQuestion();
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("TheApplicationVersionMustBe")));
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                return;
            }
            catch (DatabaseErrorException ex)
            {
                Succeeded = false;
                RemoveStorageWithoutQuestion();
                EventLogger.Instance.WriteException(ex);
                // The message names the path of the storage that could not be read.
                ChangeMessage(string.Format("{0}.", string.Format(LanguageResources.GetString("UnableToReadFile"), storage.Path)));
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                return;
            }
            catch (Exception ex)
            {
                // Any other load error gets the same treatment, with the exception's own text in
                // the message.
                Succeeded = false;
                RemoveStorageWithoutQuestion();
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                return;
            }

            // Success is read back from the storage itself rather than assumed from the absence of
            // exceptions.
            Succeeded = storage.IsLoaded;

            if (Succeeded == true)
            {
                // The recent-systems entry is refreshed or added using the proxy's current
                // metadata. This reads ElementProxy, so it is skipped when there is no proxy.
                if (ElementProxy != null)
                {
                    // Entries are keyed by storage path. The date set here marks the entry as just
                    // used, and every other field is copied from the proxy.
                    MRUData item = MRUSystems.Instance.Search(storage.Path);
                    if (item != null)
                    {
                        item.Date = DateTime.Now;
                        item.Comment = ElementProxy.Description;
                        item.FilePresentOnDisk = ElementProxy.FileExistOnDisk;
                        item.AccessControlEnabled = ElementProxy.AccessControlEnabled;
                        item.SystemName = ElementProxy.Name;
                        item.Version = ElementProxy.MinimumVersion;
                        item.CreationDate = ElementProxy.CreationDateTime;

                        MRUSystems.Instance.Update(item);
                    }
                    else
                    {
                        MRUSystems.Instance.Add(storage.Path, ElementProxy.Description, ElementProxy.FileExistOnDisk, ElementProxy.AccessControlEnabled, ElementProxy.Name, ElementProxy.MinimumVersion, ElementProxy.CreationDateTime);
                    }
                }

                // Validation can still turn Succeeded back to false, either when the run was
                // cancelled or when an unsupported device is found while the prompt setting is on.
                ValidateSupportForAllDevices();
            }
            else
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
        }

        /// <summary>
        /// Returns without setting Succeeded when there is no proxy, so export, compact and reload,
        /// which check Succeeded afterwards, stop there. Active modem, Ethernet and serial
        /// connections are ended before the unload.
        /// </summary>
        private void UnloadStorage()
        {
            if (ElementProxy == null)
                return;
            try
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("HangUp")));
                RestrictedConnectionsManager.Instance.ModemConn.HangupActive();
                RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();
                RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();

                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Unload")));
                DataFacade.MainContainer.UnloadStorage(ElementProxy.TypedData);
                // After the unload, the proxy itself becomes the selected element.
                DataFacade.SelectedElement = ElementProxy;
                Succeeded = true;
            }
            catch
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("UnknownProblemOccurred")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
            finally
            {
                // A full garbage collection runs after every unload attempt, successful or not.
                GC.Collect();
            }
        }

        /// <summary>
        /// Asks for confirmation naming the system. On No it calls Cancel yet still sets Succeeded
        /// to true, so a declined delete ends as a cancelled run rather than a failure.
        /// </summary>
        private void DeleteStorage()
        {
            if (ElementProxy == null)
                return;
            try
            {
                string msg = string.Format(CultureInfo.InvariantCulture, LanguageResources.GetString("SystemWillBeDeleted"), ElementProxy.Name);
                if (WaitForUserChoice(string.Format("{0}. {1}", msg, LanguageResources.GetString("AreYouSureYouWantToContinue")), BackgroundChoiceButtons.YesNo) == DialogResult.Yes)
                {
                    ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("HangUp")));
                    RestrictedConnectionsManager.Instance.ModemConn.HangupActive();
                    RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();
                    RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();

                    ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}....", LanguageResources.GetString("Delete")));
                    // Context elements and the selection are cleared both before and after the
                    // container deletes the storage, so neither refers to it during or after the
                    // deletion.
                    DataFacade.ContextElements.RemoveAll();
                    DataFacade.SelectedElement = null;
                    DataFacade.MainContainer.DeleteStorage(ElementProxy.TypedData);
                    DataFacade.ContextElements.RemoveAll();
                    DataFacade.SelectedElement = null;
                }
                else
                {
                    Cancel();
                }
                Succeeded = true;
            }
            catch (StorageIOException)
            {
                // A storage I/O failure gets its own cannot-remove message; every other exception
                // falls to the generic handler below.
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("CannotRemoveStorage")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
            catch (Exception)
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("UnknownProblemOccurred")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
        }

        /// <summary>
        /// Without asking, ends active connections, clears context and selection, detaches the
        /// storage from the container and clears them again. It has no handler of its own:
        /// RemoveStorage wraps it in one, but in LoadStorage's catch blocks an exception here
        /// escapes the catch. Without a proxy it does nothing.
        /// </summary>
        private void RemoveStorageWithoutQuestion()
        {
            if (ElementProxy == null)
                return;
            RestrictedConnectionsManager.Instance.ModemConn.HangupActive();
            RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();
            RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();

            ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Close")));
            DataFacade.ContextElements.RemoveAll();
            DataFacade.SelectedElement = null;

            DataFacade.MainContainer.RemoveStorage(ElementProxy.TypedData);

            DataFacade.ContextElements.RemoveAll();
            DataFacade.SelectedElement = null;
        }

        /// <summary>
        /// Used by the Remove operation, which always shows the prompt.
        /// </summary>
        private void RemoveStorage()
        {
            RemoveStorage(true);
        }

        /// <summary>
        /// promptUser false skips the dialog, as RemoveWithoutQuestion requires. A declined prompt
        /// calls Cancel but leaves Succeeded true, as DeleteStorage does.
        /// </summary>
        private void RemoveStorage(bool promptUser)
        {
            if (ElementProxy == null)
                return;
            try
            {
                if (promptUser == true)
                {
                    string msg = string.Format(LanguageResources.GetString("SystemWillBeRemovedFrom"), ElementProxy.Name);
                    if (WaitForUserChoice(string.Format(CultureInfo.InvariantCulture, "{0}?", msg), BackgroundChoiceButtons.YesNo) == DialogResult.Yes)
                        RemoveStorageWithoutQuestion();
                    else
                        Cancel();
                }
                else
                {
                    RemoveStorageWithoutQuestion();
                }
                Succeeded = true;
            }
            catch (Exception)
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("UnknownProblemOccurred")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
        }

        /// <summary>
        /// Needs both StorageName and StoragePath; if either is null or empty it returns with
        /// Succeeded still false and Storage unchanged. On success Storage holds the attached
        /// element, which LoadStorage's conversion route uses to find the new proxy.
        /// </summary>
        private void AttachStorage()
        {
            if (string.IsNullOrEmpty(StorageName) == true || string.IsNullOrEmpty(StoragePath) == true)
                return;
            try
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("OpenSystem")));
                Storage = DataFacade.MainContainer.AttachStorage(StorageName, StorageDescription, StoragePath, StoragePassword);
                Succeeded = true;
            }
            catch (ElementExistException)
            {
                // A name clash and an already-attached file each get a specific message; anything
                // else is reported as an unknown problem.
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}", LanguageResources.GetString("SystemNameMustBeUniqe")));
                Succeeded = false;
            }
            catch (FileExistException ex)
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, LanguageResources.GetString("SystemFileIsAlredyAttachedTo"), ex.Path));
                Succeeded = false;
            }
            catch (Exception)
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("UnknownProblemOccurred")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
                Succeeded = false;
            }
        }

        /// <summary>
        /// Has the same preconditions and Storage assignment as AttachStorage, but the container
        /// creates a new storage. File-visitor errors also show the exception text.
        /// </summary>
        private void NewStorage()
        {
            if (string.IsNullOrEmpty(StorageName) == true || string.IsNullOrEmpty(StoragePath) == true)
                return;
            try
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("NewSystem")));
                Storage = DataFacade.MainContainer.CreateStorage(StorageName, StorageDescription, StoragePath, StoragePassword);
                Succeeded = true;
            }
            catch (ElementExistException)
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("SystemWithSpecifiedNameAlready")));
            }
            catch (FileExistException ex)
            {
                ChangeMessage(string.Format(LanguageResources.GetString("SystemFileIsAlredyAttachedTo"), ex.Path));
                Succeeded = false;
            }
            catch (FileVisitorException ex)
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}: {1}", LanguageResources.GetString("Error"), ex.Message));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
            catch (Exception)
            {
                Succeeded = false;
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("UnknownProblemOccurred")));
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("OperationFail")));
            }
        }

        /// <summary>
        /// Extracts the archive into ImportExportPath and takes the first entry with a storage-file
        /// extension as ImportedDBFile. Success only means a candidate was found; the file is not
        /// opened here.
        /// </summary>
        private void ImportStorage()
        {
            this.ImportedDBFile = null;

            if (string.IsNullOrEmpty(ImportExportPath) == true || string.IsNullOrEmpty(ImportSourcePath) == true)
                return;  

            ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}: {1}...", LanguageResources.GetString("Import"), ImportSourcePath));

            FileInfo fi = new FileInfo(ImportSourcePath);

            // A zero-length archive is rejected before extraction, with Succeeded left false.
            if (fi.Length == 0)
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("EmptyFile")));
                return;
            }

            try
            {
                // Gets an empty list when the archive cannot be read or any entry would land
                // outside the target folder. The loop below then finds nothing and the format
                // error is reported.
                IEnumerable<string> extractedFileNames = ExtractStorageFiles(ImportSourcePath, ImportExportPath);

                var newExtension = Studio.Settings.Properties.Settings.Default.FileExtenstionSystem;
                var oldExtension = Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem;

                foreach (string file in extractedFileNames)
                {
                    if (string.IsNullOrEmpty(file) == false)
                    {
                        // The extension is compared by its ending, ignoring case, against both the
                        // current and the older storage extension from settings, and the first
                        // matching entry wins. For example, entries "readme.txt" and "plant" plus
                        // the current extension select the second.
                        if (Path.GetExtension(file).EndsWith(newExtension, StringComparison.InvariantCultureIgnoreCase) || Path.GetExtension(file).EndsWith(oldExtension, StringComparison.InvariantCultureIgnoreCase))
                        {
                            // The trimmed name must still be non-empty, otherwise the loop moves
                            // on to the next entry.
                            ImportedDBFile = file.Trim();
                            if (!string.IsNullOrEmpty(ImportedDBFile))
                            {
                                Succeeded = true;
                                return;
                            }
                        }
                    }
                }

                // No candidate was found, so everything the archive listed is removed again from
                // the target folder.
                ChangeMessage(LanguageResources.GetString("IncorrectFileFormatOrNoAccess"));

                DeleteExtractedFiles(extractedFileNames, ImportExportPath);
                Succeeded = false;
            }
            catch (Exception ex)
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", ex.Message));
                Succeeded = false;
            }
        }


        /// <summary>
        /// Every entry name is checked against the target folder before anything is extracted, so
        /// one escaping entry cancels the whole extraction. The names returned are the archive's
        /// own relative names, which callers resolve against the target folder. Any exception
        /// yields an empty list after the extractor is disposed.
        /// </summary>
        private IEnumerable<string> ExtractStorageFiles(string archivePath, string targetPath)
        {
            SevenZipExtractor extractor = null;
            try
            {
                extractor = new SevenZipExtractor(archivePath);
                foreach (string entryName in extractor.ArchiveFileNames)
                {
                    if (!IsPathInsideFolder(targetPath, entryName))
                    {
                        extractor.Dispose();
                        return new List<string>();
                    }
                }
                extractor.ExtractArchive(targetPath);
            }
            catch (Exception)
            {
                if (extractor != null)
                {
                    extractor.Dispose();
                    extractor = null;
                }

                return new List<string>();
            }

            // The names are copied while the extractor is still open, before it is disposed.
            List<string> extractedFileNames = new List<string>(extractor.ArchiveFileNames);

            extractor.Dispose();

            return extractedFileNames;
        }

        /// <summary>
        /// Deletes each listed entry under the folder: directories recursively, files one by one,
        /// and names resolving outside the folder are skipped. A failure on one entry is logged and
        /// the remaining entries are still processed. Files inside an already deleted directory
        /// fail both existence checks and are passed over.
        /// </summary>
        private void DeleteExtractedFiles(IEnumerable<string> extractedFileNames, string extractionDirectoryPath)
        {
            foreach (string fileName in extractedFileNames)
            {
                try
                {
                    if (!IsPathInsideFolder(extractionDirectoryPath, fileName))
                        continue;
                    string fullPath = Path.Combine(extractionDirectoryPath, fileName);
                    if (Directory.Exists(fullPath) == true)
                        Directory.Delete(fullPath, true);
                    else if (System.IO.File.Exists(fullPath) == true)
                        System.IO.File.Delete(fullPath);
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                    continue;
                }
            }
        }

        /// <summary>
        /// Resolves both paths to full form and checks the prefix after forcing a trailing
        /// separator onto the folder, ignoring case. For folder C:\imp, entry ..\x.db resolves to
        /// C:\x.db and fails, while sub\x.db resolves to C:\imp\sub\x.db and passes. The separator
        /// keeps C:\imp2\x.db from matching C:\imp.
        /// </summary>
        private static bool IsPathInsideFolder(string folderPath, string relativeName)
        {
            string baseFull = Path.GetFullPath(folderPath);
            if (!baseFull.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
                baseFull += Path.DirectorySeparatorChar;
            string entryFull = Path.GetFullPath(Path.Combine(folderPath, relativeName));
            return entryFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Unloads so the storage files can be archived, writes the archive, then reloads. Without
        /// a proxy, UnloadStorage leaves Succeeded false, so this returns before ElementProxy is
        /// read.
        /// </summary>
        private void ExportStorage()
        {
            if (string.IsNullOrEmpty(ImportExportPath) == true)
                return;

            UnloadStorage();
            if (Succeeded == false)
                return;

            bool zipped = ZipStorage(ImportExportPath, ElementProxy.Path, ElementProxy.DatabaseName);

            // The reload runs whatever the archive result and overwrites Succeeded with the load
            // result. A failed archive then forces Succeeded to false and its partial output is
            // deleted.
            LoadStorage();

            if (zipped == false)
            {
                DeleteFile(ImportExportPath);
                Succeeded = false;
            }
        }

        /// <summary>
        /// Builds a Zip archive with Deflate at a low level. The storage file, which sits beside
        /// the data folder, goes in first; the data folder is then appended with its root name
        /// kept. A too-long output path returns false before the folder is added, leaving an
        /// archive that holds only the file.
        /// </summary>
        private bool ZipStorage(string outputPath, string storageDataPath, string storageFileName)
        {
            string msg = string.Format(CultureInfo.InvariantCulture, "{0}: {1}...", LanguageResources.GetString("Export"), outputPath);
            ChangeMessage(msg);

            // Example: data path D:\sys\Plant and file name plant.db give D:\sys\plant.db.
            string storageFilePath = Path.Combine(Path.GetDirectoryName(storageDataPath), storageFileName);
            bool compressed = true;
            try
            {
                SevenZipCompressor compress = new SevenZipCompressor();
                compress.CompressionMethod = CompressionMethod.Deflate;
                compress.CompressionLevel = CompressionLevel.Low;
                compress.ArchiveFormat = OutArchiveFormat.Zip;
                compress.CompressionMode = CompressionMode.Create;
                compress.IncludeEmptyDirectories = true;
                compress.PreserveDirectoryRoot = true;
                compress.CompressFiles(outputPath, storageFilePath);

                // Append mode makes the directory compression below add to the archive just
                // created instead of replacing it.
                compress.CompressionMode = CompressionMode.Append;

                // The length is checked against FileUtilities.MAX_FILE_PATH after the storage file
                // has already been written to outputPath.
                if (outputPath.Length >= FileUtilities.MAX_FILE_PATH)
                {
                    ChangeMessage(LanguageResources.GetString("OperationFail"));
                    ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
                    compressed = false;
                }
                else
                {
                    if (Directory.Exists(storageDataPath))
                    {
                        // The info file is written into the data folder before compression, so it
                        // ends up inside the archive.
                        CreateExportInfoFile(storageDataPath);
                        compress.CompressDirectory(storageDataPath, outputPath);
                    }
                }
            }
            catch (Exception ex)
            {
                ChangeMessage(ex.Message);
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("ExportFailed")));
                compressed = false;
            }
            finally
            {
                // The working directory is reset to the application's startup folder after every
                // attempt, success or failure.
                Environment.CurrentDirectory = Application.StartupPath;
            }

            return compressed;
        }

        private void CompactStorage()
        {
            if (ElementProxy == null)
                return;

            // The database path is taken from the proxy's path and database name before the
            // unload.
            string storagePath = ElementProxy.Path;
            string dbName = ElementProxy.DatabaseName;
            string dbFullPath = Path.Combine(Path.GetDirectoryName(storagePath), dbName);

            // If the unload fails, nothing is compacted and no reload is attempted.
            UnloadStorage();
            if (Succeeded == false)
                return;

            ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Compacting")));

            try
            {
                DBAdapter.CompactAccessDB(dbFullPath, "*_*_*");
            }
            catch (Exception ex)
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", ex.Message));
                Succeeded = false;
            }
            finally
            {
                // The storage is reloaded even after a compaction error.
                LoadStorage();
            }
        }

        /// <summary>
        /// Runs only for a proxy whose data is loaded. Cancellation before validation makes the
        /// load count as failed. When a device is unsupported, Succeeded and the warning flag
        /// change only if the PromptIfDeviceIsNotSupported setting is on; otherwise the load stays
        /// successful.
        /// </summary>
        private void ValidateSupportForAllDevices()
        {
            if (ElementProxy == null)
                return;

            if (ElementProxy.TypedData.IsLoaded == false)
                return;

            if (Canceled)
            {
                Succeeded = false;
                return;
            }

            ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ValidateTemplates")));

            if (ValidateElement(ElementProxy.Data))
            {
                ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}.", LanguageResources.GetString("ValidationFinished")));
            }
            else
            {
                if (Studio.Settings.Properties.Settings.Default.PromptIfDeviceIsNotSupported)
                {
                    Succeeded = false;
                    DeviceIsNotSupported = true;
                }
            }

        }

        /// <summary> 
        /// Validate all devices
        /// </summary>
        /// <param name="element">Element whose devices are validated</param>
        /// <returns>true if all devices are supported, otherwise false</returns>
        private bool ValidateElement(IElement element)
        {
            // A null device array counts as all devices supported.
            DataDevice[] devices = DataFacade.GetDevices(element);
            if (devices == null)
                return true;

            bool isSupported = true;
            for (int i = 0; i < devices.Length; i++)
            {
                // The value reported is one below the share of devices reached, except at 0. With
                // 4 devices the reports are 24, 49, 74 and 99. With 200 devices the first is
                // 1*100/200 = 0 and stays 0. Integer division keeps the value between 0 and 99.
                int progress = (i + 1) * 100 / devices.Length;
                if (progress > 0)
                    --progress;
                ReportProgress(progress);

                // Devices without a registered proxy are skipped and leave the result unchanged.
                if (DataFacade.Proxies.Contains(devices[i]) == true)
                {
                    IDeviceProxy proxy = (IDeviceProxy)DataFacade.Proxies[devices[i]];
                    ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0}: {1}...", LanguageResources.GetString("Validation"), proxy.PresentedDeviceModel));

                    DataFacade.ValidateDeviceSupport(proxy);
                    // Results count only when validation finished and the run is not cancelled.
                    // The model is examined only when the type is supported, and either one being
                    // unsupported makes the whole result false without stopping the loop.
                    if (!Canceled && proxy.IsValidated)
                    {
                        ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0} {1}: {2}", LanguageResources.GetString("RelayType"), ((IElementProxy<DataDevice>)proxy).TypedData.Type, LanguageResources.GetString(proxy.IsTypeSupported ? "Supported" : "NotSupported")));
                        if (proxy.IsTypeSupported)
                        {
                            ChangeMessage(string.Format(CultureInfo.InvariantCulture, "{0} {1}: {2}", LanguageResources.GetString("RelayModel"), proxy.PresentedDeviceModel, LanguageResources.GetString(proxy.IsModelSupported ? "Supported" : "NotSupported")));
                            if (!proxy.IsModelSupported)
                                isSupported = false;
                        }
                        else
                        {
                            isSupported = false;
                        }
                    }
                }

                // Cancellation is checked after each device and returns false at once, which the
                // caller handles in the same way as an unsupported device.
                if (Canceled)
                    return false;
            }
            return isSupported;
        }

        #region Private Methods

        /// <summary>
        /// Writes a text file named after the folder inside that folder, replacing any existing
        /// one, with the current local time and the Windows user name. For example, D:\sys\Plant
        /// gets D:\sys\Plant\Plant.txt.
        /// </summary>
        private static void CreateExportInfoFile(string path)
        {
            string name = Path.GetFileName(path);
            using (StreamWriter sw = new StreamWriter(Path.Combine(path, name + ".txt"), false))
            {
                sw.WriteLine("Export date: " + DateTime.Now.ToString());
                sw.WriteLine("User: " + GetCurrentUserName());
            }
        }

        /// <summary>
        /// Returns the current Windows identity's name, or an empty string when it cannot be read.
        /// </summary>
        private static string GetCurrentUserName()
        {
            try
            {
                return WindowsIdentity.GetCurrent().Name.ToString();
            }
            catch (Exception)
            {
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the name unchanged when no such file exists. Otherwise it tries
        /// fileName.1.backup, fileName.2.backup and so on, always adding the counter to the
        /// original name. For example, with a.db and a.db.1.backup present it returns
        /// a.db.2.backup.
        /// </summary>
        private static string GetBackupFileName(string fileName)
        {
            int i = 1;
            string tmpFileName = fileName;
            while (System.IO.File.Exists(tmpFileName) == true)
            {
                tmpFileName = string.Format("{0}.{1}.backup", fileName, i++);
            }
            return tmpFileName;
        }

        /// <summary>
        /// Returns false for an empty path or a failed delete and true otherwise. A missing file
        /// counts as done, with a warning message.
        /// </summary>
        private bool DeleteFile(string path)
        {
            if (string.IsNullOrEmpty(path))
                return false;

            ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Delete"), path));

            try
            {
                if (System.IO.File.Exists(path))
                {
                    System.IO.File.Delete(path);
                }
                else
                {
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Warning"), LanguageResources.GetString("FileNotExistOnDisk")));
                }
                return true;
            }
            catch (Exception ex)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Error"), ex.Message));
            }

            return false;
        }

        /// <summary>
        /// Paths equal when case is ignored are a no-op that reports success, and a missing source
        /// only posts a warning and also returns true. DestinationPathIsTooLong gets the
        /// path-too-long messages and any other error its own text; both return false.
        /// </summary>
        private bool MoveFile(string oldPath, string newPath)
        {
            if (string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase))
                return true;

            try
            {
                ChangeMessage(string.Format("{0}: {1} -> {2}", LanguageResources.GetString("MovingData"), oldPath, newPath));

                if (System.IO.File.Exists(oldPath))
                    System.IO.File.Move(oldPath, newPath);
                else
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Warning"), LanguageResources.GetString("FileNotExistOnDisk")));

                return true;
            }
            catch (DestinationPathIsTooLong)
            {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
            }
            catch (System.Exception ex)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Error"), ex.Message));
            }

            return false;
        }

        /// <summary>
        /// Same contract as MoveFile, but for directories. The progress message shows only the last
        /// path segments, and PathTooLongException gets the path-too-long messages.
        /// </summary>
        private bool MoveDirectory(string oldPath, string newPath)
        {
            if (string.Equals(oldPath, newPath, StringComparison.OrdinalIgnoreCase))
                return true;

            ChangeMessage(string.Format("{0}: {1} -> {2}", LanguageResources.GetString("MovingData"), Path.GetFileName(oldPath), Path.GetFileName(newPath)));

            try
            {

                if (System.IO.Directory.Exists(oldPath))
                    System.IO.Directory.Move(oldPath, newPath);
                else
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Warning"), LanguageResources.GetString("NotExists")));

                return true;
            }
            catch (PathTooLongException)
            {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
            }
            catch (System.Exception ex)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Error"), ex.Message));
            }
            return false;
        }

        /// <summary>
        /// The load runs only when the unload succeeded, so a missing proxy or a failed unload
        /// leaves Succeeded false without a load attempt.
        /// </summary>
        private void ReloadStorage()
        {
            UnloadStorage();
            if (Succeeded == false)
                return;

            LoadStorage();
        }

        #endregion
        #endregion

    }
}
