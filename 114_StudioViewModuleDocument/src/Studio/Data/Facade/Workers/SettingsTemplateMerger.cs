using Studio.MsgBox;
using System;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Model;
using WinFormsUI.Docking;
using System.IO;
using System.Windows.Forms;
using Studio.View.Module.Document;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Class responsible for merging settings files
    /// </summary>
    public class SettingsTemplateMerger : TemplatePropagatation.ISettingsTemplateMerger
    {
        private readonly IDataFacade mDataFacade;
        private readonly IFilesManager mFilesManager;

        private TemplatePropagatation.ChangeMessageDelegate ChangeMessage;
        private TemplatePropagatation.WaitForUserChoiceDelegate WaitForUserChoice;

        /// <summary>
        /// Creates new instance of this class
        /// </summary>
        /// <param name="dataFacade">Data Facade</param>
        /// <param name="filesManager">Interface for managing settings files</param>
        public SettingsTemplateMerger(IDataFacade dataFacade, IFilesManager filesManager)
        {
            mDataFacade = dataFacade;
            mFilesManager = filesManager;
        }

        #region ISettingsTemplateMerger implementation

        /// <summary>
        /// Sets the delegate of the message print function
        /// </summary>
        public void SetMessageDelegate(TemplatePropagatation.ChangeMessageDelegate del)
        {
            ChangeMessage = del;
        }

        /// <summary>
        /// Sets the delegate of the function that waits for user to choose an option
        /// </summary>
        public void SetUserChoiceDeleage(TemplatePropagatation.WaitForUserChoiceDelegate del)
        {
            WaitForUserChoice = del;
        }

        /// <summary>
        /// Attempts to open the settings file with the specified path
        /// </summary>
        /// <param name="dataFile">DataFile pointing to the settings file</param>
        /// <returns>Boolean indicating if the file was opened/is open</returns>
        public bool OpenFile(DataFile dataFile)
        {
            try
            {
                // Proxies is looked up by the DataFile itself; a result that is not an IFileProxy
                // is treated as "cannot open" and no exception is raised.
                IFileProxy fileProxy = mDataFacade.Proxies[dataFile] as IFileProxy;

                if (fileProxy == null)
                    return false;

                return OpenFile(fileProxy);
            }
            catch
            {
                // Any failure while opening leaves no half-open editor behind: the file is closed
                // before false is returned.
                CloseFile(dataFile);
                return false;
            }
        }

        /// <summary>
        /// Attempts to open the settings file with the specified IFileProxy, generic overload
        /// </summary>
        /// <param name="fileProxy">Proxy pointing to the file</param>
        /// <returns>Boolean indicating if the file was opened/is open</returns>
        private bool OpenFile(IFileProxy fileProxy)
        {
            // OpenFiles is checked by path here, so a file that is already open counts as success
            // without asking an editor to open it again.
            if (!mFilesManager.OpenFiles.Contains(fileProxy.Path))
            {
                string extension;
                // The extension found by FindEditor is not needed here; only the editor matters.
                IFileEditor fileEditor = FindEditor(fileProxy, out extension);
                if (fileEditor == null || !fileEditor.OpenFile(fileProxy))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Closes the dataFile proxy located in the <see cref="DataFile">DataFile</see> specified.
        /// </summary>
        public void CloseFile(DataFile dataFile)
        {
            IFileProxy fileProxy = mDataFacade.Proxies[dataFile] as IFileProxy;

            if (fileProxy == null)
                return;

            // OpenFiles is keyed by proxy here, unlike the path check in OpenFile. The document is
            // disposed before the entry is removed, so the window is released while the entry
            // still points to it.
            if (mFilesManager.OpenFiles.Contains(fileProxy))
            {
                (mFilesManager.OpenFiles[fileProxy] as DockContent as SettingsDocument).Dispose();
                mFilesManager.OpenFiles.Remove(fileProxy);
            }
        }

        /// <summary>
        /// Returns the number of settings tagged as template in the Settings File
        /// </summary>
        /// <param name="file">Settings File we are interested in</param>
        /// <returns>Number of settings tagged as template in the file.</returns>
        public int GetSettingsTaggedAsTempalteCount(DataFile file)
        {
            if (file.DataFileType == DataFileType.SettingsFile)
            {
                IFileProxy fileProxy = mDataFacade.Proxies[file] as IFileProxy;

                // Counting template settings needs the document loaded, so this opens the file as
                // a side effect and leaves it open.
                if (fileProxy != null && OpenFile(fileProxy))
                    return (mFilesManager.OpenFiles[fileProxy] as DockContent as SettingsDocument).GetTemplateItemNum();
            }

            // Non-settings files, unresolved proxies and files that fail to open all count as zero
            // template settings.
            return 0;
        }

        /// <summary>
        /// Ensures that the settings file has been saved - asks user from decision if not
        /// </summary>
        public bool EnsureIsFileSaved(DataFile file, string message)
        {
            IFileProxy fileProxy = mDataFacade.Proxies[file] as IFileProxy;

            if (fileProxy == null)
            {
                ChangeMessage(LanguageResources.GetString("CouldNotFindSources") + ".");
                return false;
            }

            // The file is assumed to be open already; if it is not, sDocument is null and the next
            // line throws.
            SettingsDocument sDocument = mFilesManager.OpenFiles[fileProxy] as DockContent as SettingsDocument;

            if (!sDocument.IsModified)
                return true;

            // Only Yes saves and returns true. No, or any other result such as closing the prompt,
            // returns false so the caller does not go on with unsaved data.
            DialogResult userQuestion = WaitForUserChoice(message,
                BackgroundChoiceButtons.YesNo, false);

            if (userQuestion == DialogResult.Yes)
            {
                ChangeMessage(LanguageResources.GetString("UserChoice") + ": " +
                    LanguageResources.GetString("Yes") + ".");

                sDocument.SaveModifications();
                return true;
            }

            if (userQuestion == DialogResult.No)
            {
                ChangeMessage(LanguageResources.GetString("UserChoice") + ": " +
                    LanguageResources.GetString("No") + ".");
            }

            return false;
        }

        /// <summary>
        /// Merges the settings from the source to the destination
        /// </summary>
        /// <param name="srcFile">File whose settings will be the set of settings used for merge</param>
        /// <param name="dstFile">File in which to merge new values</param>
        /// <param name="saveAfterMerge">Indicates if destination file should be saved after merge is completed</param>
        /// <returns>Boolean indicating if merge was completed successfully</returns>
        public bool Merge(DataFile srcFile, DataFile dstFile, bool saveAfterMerge)
        {
            try
            {
                IFileProxy srcProxy;
                // The short-circuit order matters: srcProxy is only assigned when the type and
                // IsDefault checks pass, and the condition stays true if it is null.
                if (srcFile.DataFileType != DataFileType.SettingsFile || !srcFile.IsDefault ||
                    (srcProxy = mDataFacade.Proxies[srcFile] as IFileProxy) == null)
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotFindSources") + ".");
                    return false;
                }

                IFileProxy dstProxy;
                // Destination gets the same three checks, with its own message so the user can
                // tell which side was missing.
                if (dstFile.DataFileType != DataFileType.SettingsFile || !dstFile.IsDefault ||
                    (dstProxy = mDataFacade.Proxies[dstFile] as IFileProxy) == null)
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotFindDestination") + ".");
                    return false;
                }

                if (!Merge(srcProxy, dstProxy, saveAfterMerge))
                    return false;
            }
            catch (Exception exc)
            {
                // The full exception text goes to the user's message stream before the short
                // "Error" line, and it is also written to the event log.
                ChangeMessage(exc.ToString());
                ChangeMessage(LanguageResources.GetString("Error") + ".");

                EventLogger.Instance.WriteException(exc);

                return false;
            }
            return true;
        }

        #endregion

        /// <summary>
        /// Internal merge function
        /// </summary>
        private bool Merge(IFileProxy srcProxy, IFileProxy dstProxy, bool saveAfterMerge)
        {
            // Both files must already be open in the files manager; this overload does not open
            // them, so callers use OpenFile first.
            if (!mFilesManager.OpenFiles.Contains(srcProxy.Path) || !mFilesManager.OpenFiles.Contains(dstProxy.Path))
                return false;

            SettingsDocument dstSetDocument = mFilesManager.OpenFiles[dstProxy] as DockContent as SettingsDocument;

            string extension;
            // The editor is chosen from the source file type, and that editor does the merge in
            // both directions.
            IFileEditor fEditor = FindEditor(srcProxy, out extension);
            if (fEditor == null)
                return false;

            bool success;

            success = fEditor.MergeFiles(srcProxy, dstProxy);

            // The destination is only saved when the merge succeeded, and then the save result
            // becomes the result of the whole merge.
            if (success)
                if (saveAfterMerge)
                    success = dstSetDocument.SaveModifications();

            return success;
        }

        /// <summary>
        /// Gets the underlying file type of the proxy provided as parameter
        /// </summary>
        private FileType GetUnderlyingFileType(IFileProxy fileProxy)
        {
            //Try first getting through extension
            FileType fileType = mFilesManager.Types.GetFileType(Path.GetExtension(fileProxy.Name),
                fileProxy.TypedData.ProtocolType);

            // TypedData is already dereferenced in the first lookup above, so this null check only
            // guards the fallback path.
            if (fileType == null && fileProxy.TypedData != null)
            {
                //By adding new import types to the settings file we couldn't get the underlying file type.
                //In that case we are taking a look at the parent folders filter.

                DataFileFolder folder = fileProxy.Data.GetFirstParentByType<DataFileFolder>();

                if (folder != null)
                {
                    // The folder filter is a ';'-separated list such as "*.abc;*.def". Empty
                    // entries from "a;;b" or a trailing ';' are skipped, and the first entry whose
                    // extension maps to a type wins.
                    string[] extensions = folder.Filter.Split(';');

                    foreach (string ext in extensions)
                    {
                        if (String.IsNullOrEmpty(ext))
                        {
                            continue;
                        }

                        try
                        {
                            string ext2 = Path.GetExtension(ext);

                            fileType = mFilesManager.Types.GetFileType(ext2, fileProxy.TypedData.ProtocolType);
                            if(fileType != null)
                            {
                                break;
                            }
                        }
                        catch (Exception) { }
                    }
                }
            }

            return fileType;
        }

        /// <summary>
        /// Finds editor for the file with the specified proxy.
        /// </summary>
        /// <param name="fileProxy">IFileProxy containing token for the settings file.</param>
        private IFileEditor FindEditor(IFileProxy fileProxy, out string extension)
        {
            FileType fileType = GetUnderlyingFileType(fileProxy);

            extension = string.Empty;

            // The user is told about an unknown file type through a message box, so calling this
            // from a background thread shows UI from that thread.
            if (fileType == null)
            {
                string message = string.Format("{0}.", LanguageResources.GetString("FileTypeIsNotDefinedInStudio"));
                StudioMessageBox.Show(message, LanguageResources.GetString("Information"), MessageBoxButtons.OK,
                    MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
                return null;
            }

            //Using internal editor
            if (fileType.RelatedEditors != null)
            {
                foreach (var editor in fileType.RelatedEditors)
                {
                    if (!editor.IsExternal)
                    {
                        return editor;
                    }
                }
            }

            //Using external editor
            if (fileType.RelatedTypes != null)
            {
                foreach (RelatedFileType targetFileType in fileType.RelatedTypes)
                {
                    FileType target = targetFileType.RelatedType;
                    if (target != null && target.RelatedEditors != null)
                    {
                        foreach (var editor in target.RelatedEditors)
                        {
                            if (editor.IsExternal)
                            {
                                // The extension is only filled when an external editor of a
                                // related type is chosen; every other path leaves it empty.
                                extension = target.NoDotExtension;
                                return editor;
                            }
                        }
                    }
                }
            }

            if (fileType.RelatedEditors != null && fileType.RelatedEditors.Count > 0)
            {
                return fileType.RelatedEditors[0];
            }

            return null;
        }
    }
}
