/*
 * Prints an IEC 103 settings file as a background operation. It reads the settings file behind the
 * proxy, using a sibling IEC 61850 data model file when the folder has one. It writes the settings
 * to the print file, adding user notes if asked, and opens the result in the text editor. If the
 * operation is canceled after the write, it deletes the file. Progress is reported through
 * ChangeMessage, and Succeeded ends true only when the write worked and nothing was canceled.
 */
using System.ComponentModel;
using System.IO;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Facade.FilesManagement;
using WinFormsUI.Docking;


namespace Studio.Data.Facade.Workers
{
    public class SaveInPrintFileWorker : BackgroundOperation
    {
        #region Variables

        /// <summary>
        /// Source settings file; its Path is split into folder and file name for reading, and its
        /// Data is searched for an external data model.
        /// </summary>
        private IFileProxy mProxy;
        private string mFileName;
        private IFilesManager mFilesManager;
        /// <summary>
        /// The panel and the files manager must both be non-null for the finished print file to be
        /// opened in the text editor.
        /// </summary>
        private DockPanel mPanel;
        private bool mAddUserNotes;
        
        #endregion

        #region Constructor

        public SaveInPrintFileWorker(IFileProxy fileProxy, string fileName, IFilesManager filesManager, DockPanel panel, bool addUserNotes)
        {
            mProxy = fileProxy;
            mFileName = fileName;
            mFilesManager = filesManager;
            mPanel = panel;
            mAddUserNotes = addUserNotes;
        }
        #endregion

        #region Helpers

        /// <summary>
        /// Walks the collection depth-first in child order and appends one note per setting whose
        /// description is non-empty, as column.row, IDENTIFIEREND, description, SETTINGEND; column
        /// 3, row 7 gives "3.7" followed by the markers. A null collection appends nothing. The
        /// method returns null on every path, so the builder is the only output.
        /// </summary>
        private AIec103Setting UserNotesToString(ISettingsCollection collection, StringBuilder builder)
        {
            string description = "";

            if (collection == null)
                return null;

            for (int position = 0; position < collection.Count; position++)
            {
                ISettingElement element = collection.GetChild(position);

                AIec103Setting setting = element as AIec103Setting;
                if (setting != null && setting.Description.Length > 0)
                {
                    description = setting.Column.ToString() + "." + setting.Row.ToString();
                    builder.Append(description + ASettingsDescriptionParser.IDENTIFIEREND + setting.Description + ASettingsDescriptionParser.SETTINGEND);
                }
                // An element can be both a setting and a collection, so both checks run and nested
                // collections are walked recursively.
                ISettingsCollection collectionInCollection = element as ISettingsCollection;
                if (collectionInCollection != null)
                {
                    AIec103Setting subNode = UserNotesToString(collectionInCollection, builder);
                    if (subNode != null && subNode.Description.Length > 0)
                    {
                        description = subNode.Column.ToString() + "." + subNode.Row.ToString();
                        builder.Append(description + ASettingsDescriptionParser.IDENTIFIEREND + subNode.Description + ASettingsDescriptionParser.SETTINGEND);
                    }
                }
            }

            return null;
        }
        #endregion

        #region Overrides

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            // Reset first so that the early return after a failed read leaves the operation marked
            // as failed.
            Succeeded=false;
            AIec103File fileSettings=new AIec103File();
            bool success=false;
            ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("OpeningSettingsFile"), Path.GetFileName(mProxy.Path)));
            fileSettings.FilePath=Path.GetDirectoryName(mProxy.Path);
            fileSettings.FileName=Path.GetFileName(mProxy.Path);
            string externalModelFile = FindExternalDataModel();
            // Read returns 0 on success. Any other value is an error code that is shown in the
            // failure message.
            int formatSucceeded=string.IsNullOrEmpty(externalModelFile) ? fileSettings.Read() : fileSettings.Read(externalModelFile);
            if (formatSucceeded != 0)
            {
                ChangeMessage(string.Format("{0} [{1}]", LanguageResources.GetString("OperationFail"), formatSucceeded));
                // Disposed here because the early return skips the Dispose call after the write.
                fileSettings.Dispose();
                return;
            }
            else ChangeMessage(string.Format("{0}", LanguageResources.GetString("OperationSuccess")));

            ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("SaveInPrintFile"), Path.GetFileName(mFileName)));

            // Cancellation is checked once, after the read. If the operation is canceled here,
            // nothing is written and success stays false.
            if (!Canceled)
            {

                StringBuilder builder = new StringBuilder();

                if (mAddUserNotes)
                {
                UserNotesToString(fileSettings.SettingsCollection, builder);
                }

                // The notes text is empty when user notes are off; a return of 0 means the print
                // file was written.
                if (fileSettings.SaveInPrintFile(null, mFileName, builder.ToString()) == 0)
                {
                    success = true;
                    ChangeMessage(string.Format("{0}",LanguageResources.GetString("OperationSuccess")));
                }
                else
                {
                    ChangeMessage(string.Format("{0}",LanguageResources.GetString("OperationFail")));
                }
            }

            fileSettings.Dispose();

            if (!Canceled && success && mPanel != null && mFilesManager != null && mFilesManager.CheckTextEditor())
            {
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("OpeningPrintFile"), Path.GetFileName(mFileName)));
                mFilesManager.OpenTextFile(mFileName, mPanel);
            }

            // A cancel that arrives after a successful write removes the partly delivered result;
            // errors from the delete are ignored so the cancel still completes.
            if (Canceled && success)
            {
                try
                {
                    if(System.IO.File.Exists(mFileName))
                    {
                        System.IO.File.Delete(mFileName);
                    }
                }
                catch {}
            }
            Succeeded=success && !Canceled;
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Returns the full path of the first IEC103_Iec61850 data file among the siblings in the
        /// proxy's parent folder, or null when the proxy, its data, the folder or a match is
        /// missing, in which case the settings file is read without a model.
        /// </summary>
        private string FindExternalDataModel()
        {
            if (mProxy == null || mProxy.Data == null)
            {
                return null;
            }

            DataFileFolder folderDataFile = mProxy.Data.Parent as DataFileFolder;
            if (folderDataFile == null)
            {
                return null;
            }

            DataFile[] files = folderDataFile.GetAllChildrenByType<DataFile>();
            if (files == null)
            {
                return null;
            }
            foreach (DataFile file in files)
            {
                if (file.DataFileType == DataFileType.IEC103_Iec61850)
                {
                    return FileUtilities.GetFullPath(file);
                }
            }

            return null;
        }

        private void OnFileSettingsProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            if (IsBusy)
            {
                ReportProgress(e.ProgressCurrent*100/e.ProgressMax);
            }
        }

        #endregion
    }
}
