#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions.FileVisitor;

#endregion

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Deletes a project element after checks for open files, locks and read-only state, and after
    /// the user confirms.
    /// </summary>
    public class DeleteElementWorker : BackgroundOperation,IComparer<DataDevice>
    {
        #region Fields

        private IElementProxy mElementProxy;
        private IDataFacade mDataFacade;
        private IFilesManager mFilesManager;
        private IElementProxy mNewSelection;
        // Files the folder check made writable, set read-only again when the user keeps them.
        private readonly List<string> mReadOnlyFiles = new List<string>();

        #endregion

        #region Constructors

        public DeleteElementWorker(IDataFacade dataFacade, IFilesManager filesManager, IElementProxy elementProxy)
        {
            mFilesManager = filesManager;
            mDataFacade = dataFacade;
            mElementProxy = elementProxy;
        }

        #endregion

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Succeeded = false;
            // Any open file in the subtree blocks the whole deletion.
            if (mDataFacade == null || !CheckOpenedFiles(mElementProxy))
                return;

            int lProtocol = GetProtocolFromProxy(mElementProxy);
            // The file and folder lock checks run only when a protocol is found on the element,
            // its parents or its children.
            if (lProtocol != (int)ProtocolTypeEnum.Unknown)
            {
                if (!CheckFilesAccess(mElementProxy.Data, lProtocol))
                    return;
                if (!CheckFoldersAccess(mElementProxy.Data))
                    return;
            }

            // Checks if it is about a file and if it is write-protected.
            bool lReadOnlyFlag = false;
            IFileProxy lFile = mElementProxy as IFileProxy;
            if (lFile != null)
            {
                try
                {
                    // A read-only file does not block deletion; it only adds a warning to the
                    // confirmation prompt.
                    if (System.IO.File.Exists(lFile.Path) &&
                        ((System.IO.File.GetAttributes(lFile.Path) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly))
                    {
                        lReadOnlyFlag = true;
                    }
                }
                catch (PathTooLongException)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")));
                    return;
                }
                catch (FileNotFoundException)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString("FileNotExistOnDisk")));
                    return;
                }
                catch (DirectoryNotFoundException)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString("FileNotExistOnDisk")));
                    return;
                }
                catch (Exception)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                    return;
                }
            }


            // Prompts the user to confirm if he really wants to delete this element.
            string lMessage = LanguageResources.GetString("AreYouSureYouWantToDelete");
            int lCount = mElementProxy.Data.Elements.Count;
            if (lCount > 0)
            {
                lMessage = string.Format(LanguageResources.CultureInformation, "{0}.\n{1}",
                    LanguageResources.GetString("DeletingThisItemWillAlsoDeleteAllItemsAttachedToIt"), lMessage);
            }

            if (lReadOnlyFlag)
            {
                lMessage = string.Format(LanguageResources.CultureInformation, "{0}.\n{1}",
                    LanguageResources.GetString("TheFileIsReadOnly"), lMessage);
            }

            // The worker waits here for the user's answer before any change is made.
            if (WaitForUserChoice(lMessage, BackgroundChoiceButtons.YesNo) == DialogResult.Yes)
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("Yes")));

                try
                {
                    //Find the parent proxy for select it in treeview tab
                    if (mElementProxy != null && mElementProxy.Data.Parent != null
                        && mDataFacade.Proxies.Contains(mElementProxy.Data.Parent))
                    {
                        mNewSelection = mDataFacade.Proxies[mElementProxy.Data.Parent];
                    }

                    int lProtocolIndex = -1;
                    string lServiceFilePath = string.Empty;
                    if (lFile != null)
                    {
                        // The protocol and path are saved now, because the related files are
                        // removed only after the element itself is gone.
                        lProtocolIndex = ((IFileProxy)lFile).TypedData.ProtocolType;
                        lServiceFilePath = lFile.Path;
                    }

                    //Need to remove from monitoring list !
                    mDataFacade.ContextElements.Remove(mElementProxy);

                    // Disconnects from that device, if it is connected
                    RestrictedConnectionsManager.Instance.ModemConn.HangupDependentBy(mElementProxy);

                    RestrictedConnectionsManager.Instance.EthernetConn.TerminateDependentBy(mElementProxy);

                    RestrictedConnectionsManager.Instance.SerialConn.TerminateDependentBy(mElementProxy);

                    // Deletes the element
                    mDataFacade.MainContainer.Delete(mElementProxy.Data, true);
                    mDataFacade.DeleteProxyRecurent(mElementProxy.Data);

                    //Analyze the device features if a deviceport is deleted because the device protocol selector need to be refresh.
                    if (mElementProxy.Data is DataDevicePort)
                    {
                        // The parent device's features are analysed again after a port is removed,
                        // so the device's protocol selector is refreshed.
                        DataDevice lParentDevice = mElementProxy.Data.GetFirstParentByType<DataDevice>();
                        mDataFacade.AnalyzeDeviceFeatures(lParentDevice);
                    }

                     //Remove tmw, dat, evt
                    if (lProtocolIndex > 0 && !string.IsNullOrEmpty(lServiceFilePath))
                    {
                        mFilesManager.DeleteRelatedFiles(lServiceFilePath, lProtocolIndex);
                    }

                    Succeeded = true;
                }
                catch (FileVisitorException dce)
                {
                    if (dce.InnerException is UnauthorizedAccessException)
                        ChangeMessage(string.Format("{0} {1}", dce.Message, LanguageResources.GetString("NotAccesible")));
                    Succeeded = false;
                }
                catch
                {
                    Succeeded = false;
                }
            }
            else
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("No")));
                // Saying No counts as success but marks the run as cancelled, so the selection
                // stays as it is.
                RestoreReadOnlyAttributes(mReadOnlyFiles);
                Cancel();
                Succeeded = true;
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (Succeeded)
                {
                    // If operation has not been canceled the new selection is the parent.
                    if (!Canceled)
                        mDataFacade.SelectedElement = mNewSelection;
                    mElementProxy = null;
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Checks if there are folders that couldn't be accessed by the app.
        /// </summary>
        /// <param name="element">The element to be deleted.</param>
        /// <returns>False if there is a folder that is not deletable, otherwise, True.</returns>
        private bool CheckFoldersAccess(IElement element)
        {
            try
            {
                // Children are checked first, depth first, and the first locked folder stops the
                // check.
                foreach (IElement lElement in element.Elements)
                {
                    if (!CheckFoldersAccess(lElement))
                        return false;
                }

                var lFolder = element as DataFileFolder;
                if (lFolder != null)
                {
                    string lFilePath = FileSystemAdapter.GetPath(lFolder);
                    if (Directory.Exists(lFilePath) && IsDirectoryOpen(lFilePath, mReadOnlyFiles))
                    {
                        ChangeMessage(string.Format(LanguageResources.GetString("DirectoryIsBeingUsed"), lFilePath));
                        return false;
                    }
                }
            }
            catch (Exception)
            {
            }

            return true;
        }

        /// <summary>
        /// Tries to open a file, if this fails then returns true.
        /// </summary>
        /// <param name="dirPath">The directory to be checked.</param>
        /// <returns>True if the file couldn't be accessed, otherwise, False.</returns>
        private static bool IsDirectoryOpen(string dirPath, List<string> readOnlyFiles)
        {
            try
            {
                //At FENNOZA S1 Studio folder (newly created) there will be tmp folders and validation folders for import and export files validations purposes
                string lTempFolder = Path.Combine(Path.Combine(Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio");
                if (!Directory.Exists(lTempFolder))
                    Directory.CreateDirectory(lTempFolder);

                // The random suffix keeps repeated checks from colliding in the temp folder.
                var lDestinyFolderName = Path.Combine(lTempFolder, Path.GetFileName(dirPath) + Path.GetRandomFileName());

                //Move to another directory is not allowed for network, so let's improve this check
                var lFirstDir = new DirectoryInfo(dirPath);
                var lSecondDir = new DirectoryInfo(lDestinyFolderName);
                // Directory.Move cannot cross volumes, so the move and move-back test runs only
                // when the roots match; otherwise a copy and delete test is used.
                if (lFirstDir.Root.Name.Equals(lSecondDir.Root.Name, StringComparison.InvariantCultureIgnoreCase))
                {
                    RemoveReadOnlyAttributes(dirPath, readOnlyFiles);
                    // If the first move works but the second fails, the contents are copied back
                    // from the temp location.
                    Directory.Move(dirPath, lDestinyFolderName);
                    try
                    {
                        Directory.Move(lDestinyFolderName, dirPath);
                    }
                    catch
                    {
                        CopyFolder(lDestinyFolderName, dirPath);
                        throw;
                    }
                }
                else
                {
                    return IsDirectoryOpenExt(dirPath, lDestinyFolderName, readOnlyFiles);
                }
            }
            catch (PathTooLongException)
            {

            }
            catch (IOException)
            {
                return true;
            }
            catch (Exception)
            {
                return false;
            }

            return false;
        }

        private static bool IsDirectoryOpenExt(string dirPath, string tmpDirPath, List<string> readOnlyFiles)
        {
            RemoveReadOnlyAttributes(dirPath, readOnlyFiles);        
            // The contents are backed up before the delete, and the finally block copies them back
            // whatever happens.
            CopyFolder(dirPath, tmpDirPath);
            try
            {  
                // A partial delete can fail with an IOException after some files are gone; those
                // files are restored from the copy.
                Directory.Delete(dirPath, true);
            }
            catch (IOException)
            {
                return true;
            }
            finally
            {
                CopyFolder(tmpDirPath, dirPath);
                try
                {
                    Directory.Delete(tmpDirPath, true);
                }
                catch (Exception) { }
            }

            return false;
        }
       
        private bool IsDirectoryDeletable(string dirPath)
        {
            //Only with the moving it´s enough to detect if the users has access or not to the folder
            return true;
        }

        /// <summary>
        /// Checks if all the linked files are write-protected.
        /// </summary>
        /// <param name="mElement"></param>
        /// <param name="protocolType"></param>
        /// <returns>False if at least one file is write-protected, otherwise, True.</returns>
        private bool CheckFilesAccess(IElement mElement, int protocolType)
        {
            if (mElement.Elements.Count > 0)
            {
                foreach (IElement lElement in mElement.Elements)
                {
                    if (!CheckFilesAccess(lElement, protocolType))
                        return false;
                }
            }
            else
            {
                try
                {
                    var lFile = mElement as DataFile;
                    if (lFile != null)
                    {
                        string lFilePath = FileSystemAdapter.GetPath(lFile);
                        if (!System.IO.File.Exists(lFilePath))
                            return true;

                        // The data file itself is added to its related files so that all of them
                        // are checked.
                        List<string> lFiles = mFilesManager.GetExistRelatedFiles(lFilePath, protocolType, true);
                        lFiles.Add(lFilePath);

                        foreach (string lLinkedFile in lFiles)
                        {
                            // This checks lFilePath, not lLinkedFile, and IsFileDeletable always
                            // returns true.
                            if (!IsFileDeletable(lFilePath))
                            {
                                ChangeMessage(string.Format(LanguageResources.GetString("YouDontHaveAccess"), lLinkedFile));
                                return false;
                            }
                            // The first file that is in use stops the check and reports that file.
                            if (IsFileOpen(lLinkedFile))
                            {
                                ChangeMessage(string.Format(LanguageResources.GetString("FileIsUsedByAnotherProcess"),
                                    lLinkedFile));
                                return false;
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            return true;
        }

        private bool IsFileDeletable(string filePath)
        {
            //Only with the moving it´s enough to detect if the users has access or not to the file
            return true;
        }

        /// <summary>
        /// Tries to open a file, if this fails it means that the file is being used by another process.
        /// </summary>
        /// <param name="filePath">The file to be checked.</param>
        /// <returns>True if the file couldn't be accessed, otherwise, False.</returns>
        private bool IsFileOpen(string filePath)
        {
            try
            {
                // Opening in Append mode fails if another process holds the file.
                System.IO.File.Open(filePath, FileMode.Append).Close();

                //At FENNOZA S1 Studio folder (newly created) there will be tmp folders and validation folders for import and export files validations purposes
                string lTempFolder = Path.Combine(Path.Combine(Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio");
                if (!Directory.Exists(lTempFolder))
                    Directory.CreateDirectory(lTempFolder);

                lTempFolder = Path.Combine(lTempFolder, Path.GetRandomFileName());
                
                // Moving the file out and back detects holds that still allow Append.
                System.IO.File.Move(filePath, lTempFolder);
                try
                {
                    System.IO.File.Move(lTempFolder, filePath);
                }
                catch
                {
                    // The file could not be moved back, so it is copied back from the temp location.
                    System.IO.File.Copy(lTempFolder, filePath, true);
                    throw;
                }
            }
            catch (PathTooLongException)
            {

            }
            catch (IOException)
            {
                return true;
            }
            catch (Exception)
            {
                return false;
            }

            return false;
        }

        /// <summary>
        /// Gets the Protocol to be used from the selected or its parent protocol.
        /// </summary>
        /// <param name="proxy"></param>
        /// <returns></returns>
        private int GetProtocolFromProxy(IElementProxy proxy)
        {
            // The protocol is taken from the element itself, then its nearest parent port, then
            // its first child port.
            var lProtocol = proxy.Data as DataDevicePort;

            if (lProtocol != null)
                return lProtocol.ProtocolType;

            lProtocol = mElementProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (lProtocol != null)
                return lProtocol.ProtocolType;

            DataDevicePort[] lChildrenProtocol = mElementProxy.Data.GetAllChildrenByType<DataDevicePort>();
            if (lChildrenProtocol.Length > 0)
                return lChildrenProtocol[0].ProtocolType;
            
            return (int)ProtocolTypeEnum.Unknown;
        }

        /// <summary>
        /// Checks if the file canr be deleted, if any of the file is being used by the Studio the deletion will not be allowed.
        /// </summary>
        private bool CheckOpenedFiles(IElementProxy element)
        {
            IFileProxy lFile = element as IFileProxy;
            if (lFile != null)
            {
                if (mFilesManager.OpenFiles.Contains(lFile))
                {
                    ChangeMessage(string.Format("{0}: {1}",
                        LanguageResources.GetString("PleaseCloseThisFileBeforeRemovingIt"),
                        lFile.Data.Name));
                    return false;
                }
            }
            else
            {
                if (element.Data.Elements.Count > 0)
                {
                    foreach (IElement lElement in element.Data.Elements)
                    {
                        // Children without a proxy are skipped.
                        if (mDataFacade.Proxies.Contains(lElement) && !CheckOpenedFiles(mDataFacade.Proxies[lElement]))
                            return false;
                    }
                }
            }

            return true;
        }

        private static void CopyFolder(string srcFolder, string dstFolder)
        {
            if (!Directory.Exists(dstFolder))
            {
                Directory.CreateDirectory(dstFolder);
            }

            string[] files = Directory.GetFiles(srcFolder);
            foreach (var file in files)
            {
                var dstFilePath = Path.Combine(dstFolder, Path.GetFileName(file));
                if (System.IO.File.Exists(dstFilePath))
                {
                    if ((System.IO.File.GetAttributes(dstFilePath) & FileAttributes.ReadOnly) != 0)
                    {
                        // The read-only flag is cleared first, because File.Delete throws on
                        // read-only files.
                        System.IO.File.SetAttributes(dstFilePath, System.IO.File.GetAttributes(dstFilePath) & ~FileAttributes.ReadOnly);
                    }

                    System.IO.File.Delete(dstFilePath);
                }

                System.IO.File.Copy(file, dstFilePath);
            }

            string[] dirs = Directory.GetDirectories(srcFolder);
            foreach (var dir in dirs)
            {
                var dstDirPath = Path.Combine(dstFolder, Path.GetFileName(dir));
                CopyFolder(dir, dstDirPath);
            }        
        }

        private static void RemoveReadOnlyAttributes(string path, List<string> readOnlyFiles)
        {
            string[] files = Directory.GetFiles(path);
            foreach (var file in files)
            {
                var lAttributes = System.IO.File.GetAttributes(file);
                if ((lAttributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                {
                    System.IO.File.SetAttributes(file, lAttributes & ~FileAttributes.ReadOnly);
                    readOnlyFiles.Add(file);
                }
            }

            string[] lSubDirs = Directory.GetDirectories(path);
            foreach (var subDir in lSubDirs)
            {
                RemoveReadOnlyAttributes(subDir, readOnlyFiles);
            }
        }

        private static void RestoreReadOnlyAttributes(List<string> readOnlyFiles)
        {
            foreach (var file in readOnlyFiles)
            {
                // A file is missing only when the folder could not be moved back.
                if (System.IO.File.Exists(file))
                {
                    System.IO.File.SetAttributes(file, System.IO.File.GetAttributes(file) | FileAttributes.ReadOnly);
                }
            }
        }
        public int Compare(DataDevice x, DataDevice y)
        {
            // Returns 0 for equal serials and -1 otherwise, so this gives no ordering; it only
            // tests equality.
            if (x.Serial == y.Serial)
                return 0;
            return -1;
        }

    }
}
