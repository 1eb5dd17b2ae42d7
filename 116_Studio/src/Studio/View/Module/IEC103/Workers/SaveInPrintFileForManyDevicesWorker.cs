/*
 * Creates text print files from many settings files. For each DataFile it reads the settings with
 * AIec103File, using a data model file from the same folder when one exists, and writes a print
 * file with an unused name beside the settings file. It can include user notes, then inserts the
 * new file into the data facade's main container under the nearest DataFileFolder. Progress moves
 * forward by an equal share for each successfully read file. The final Status is Error when no
 * file succeeded, Success when all did, and SuccessWithWarning otherwise.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.IEC103.Workers
{
    public class SaveInPrintFileForManyDevicesWorker : BackgroundOperation
    {
        private readonly IEnumerable<DataFile> mDataFiles;
        private readonly bool mIsIncludeUserNotes;
        
        private IDataFacade mDataFacade;
        /// <summary>
        /// Running percentage as a float, so fractional steps add up without losing their
        /// remainders.
        /// </summary>
        private float mCurrentProgress;
        private float mStep;

        public SaveInPrintFileForManyDevicesWorker(IDataFacade dataFacade, IEnumerable<DataFile> dataFiles, bool addUserNotes)
        {
            mDataFacade = dataFacade;
            mDataFiles = dataFiles;
            mIsIncludeUserNotes = addUserNotes;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // An empty or null input only shows a message and returns without setting Status.
            if (mDataFiles == null || mDataFiles.Count() == 0)
            {
                ChangeMessage(LanguageResources.GetString("IncorrectInput") + @".");
                return;
            }

            ChangeMessage(LanguageResources.GetString("SavePx30SettingsInPrintFilesProcStarted") + @"...");

            string dataFilePath;
            string printPath;
            var iSuccessFilesCount = 0;
            var iFailFilesCount = 0;
            var iTotalFilesCount = mDataFiles.Count();

            //init progress
            mCurrentProgress = 0.0f;
            // Each file is worth 100 / count percent, for example three files give about 33.3
            // each.
            mStep = (float)100 / iTotalFilesCount;

            foreach (var dataFile in mDataFiles)
            {
                // A cancelled run returns before any Status is set.
                if (Canceled) { return; }
                //get path of settings file and create printFile path
                dataFilePath = FileUtilities.GetFullPath(dataFile);
                printPath = ProposePrintFilePathInSettingsFolder(dataFilePath);
                ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("OpeningSettingsFile"), dataFile.FullName));

                var file = new AIec103File
                {
                    FilePath = Path.GetDirectoryName(dataFilePath),
                    FileName = Path.GetFileName(dataFilePath),
                };
                //read settings file
                var path = FindExternalDataModel(dataFile);
                // When the folder holds a data model file, it is passed to Read as the path;
                // otherwise the default Read is used.
                var errorCode = string.IsNullOrEmpty(path) ? file.Read() : file.Read(path: path);
                //if cannot read settings - skip the file
                if (errorCode != 0)
                {
                    ChangeMessage(string.Format("{0} [{1}]", LanguageResources.GetString("OperationFail"), errorCode));
                    file.Dispose();
                    continue;
                }

                ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("SavingPrintFile"), Path.GetFileName(printPath)));

                if (Canceled) { return; }
                
                var builder = new StringBuilder();
                if (mIsIncludeUserNotes)
                {
                    // Only the builder is used; the method's return value is ignored.
                    UserNotesToString(file.SettingsCollection, builder);
                }

                var err = file.SaveInPrintFile(path: printPath, userNote: builder.ToString());

                if (err == 0)
                {
                    iSuccessFilesCount++;
                    var parent = dataFile.GetFirstParentByType<DataFileFolder>();

                    if (parent == null)
                    {
                        return;
                    }

                    var newDataFile = new DataFile(-1, Path.GetFileName(printPath), parent);
                    // The new print file is added to the project tree beside its settings file, so
                    // it shows up in the same folder.
                    mDataFacade.MainContainer.Insert(newDataFile, parent);

                    ChangeMessage(LanguageResources.GetString("OperationSuccess") + @".");
                }
                else
                {
                    iFailFilesCount++;
                    ChangeMessage(LanguageResources.GetString("OperationFail") + @".");
                }

                IncrementProgress();

                file.Dispose();
                if (Canceled) { return; }
            }

            ChangeMessage(LanguageResources.GetString("SavePx30SettingsInPrintFilesProcFinished") + @".");

            // Any file that fails to read or save keeps iSuccessFilesCount below the total.
            if (iSuccessFilesCount == 0)
            {
                Status = BackgroundOperationStatus.Error;
                return;
            }
            
            if (iSuccessFilesCount == iTotalFilesCount)
            {
                // Reaching here means every file succeeded, so Success is the result.
                Status = iFailFilesCount == 0 ? BackgroundOperationStatus.Success : BackgroundOperationStatus.SuccessWithWarning;
                return;
            }

            Status = BackgroundOperationStatus.SuccessWithWarning;
        }

        /// <summary>
        /// Adds mStep / divider to the running percentage. With the default divider of 1, one call
        /// completes one file's share.
        /// </summary>
        private void IncrementProgress(int divider = 1)
        {
            mCurrentProgress += mStep / divider;
            UpdateProgress(mCurrentProgress);
        }

        private void UpdateProgress(float progress)
        {
            // The float is truncated toward zero and capped at 100, so about 33.3 reports as 33.
            ReportProgress(((int)progress) > 100 ? 100 : (int)progress);
        }
        

        #region UserNotes
        /// <summary>
        /// Walks the settings tree depth first. For each AIec103Setting with a non-empty
        /// description it appends "column.row", IDENTIFIEREND, the description and SETTINGEND; a
        /// setting at column 5, row 2 gives "5.2" plus the separators. The return value is null on
        /// every path, so the output is gathered only in builder.
        /// </summary>
        private AIec103Setting UserNotesToString(ISettingsCollection collection, StringBuilder builder)
        {
            if (collection == null)
            {
                return null;
            }

            for (int i = 0; i < collection.Count; ++i)
            {
                var child = collection.GetChild(i);
                var setting = child as AIec103Setting;

                if (setting != null && setting.Description.Length > 0)
                {
                    var location = setting.Column + "." + setting.Row;
                    builder.Append(location + ASettingsDescriptionParser.IDENTIFIEREND + setting.Description + ASettingsDescriptionParser.SETTINGEND);
                }

                // A child may be a setting and a collection at once, so it is checked for both,
                // and nested notes are written after their parent's own note.
                var innerCollection = child as ISettingsCollection;
                if (innerCollection != null)
                {
                    var innerCollecProxy = UserNotesToString(innerCollection, builder);
                    if (innerCollecProxy != null && innerCollecProxy.Description.Length > 0)
                    {
                        var location = innerCollecProxy.Column + "." + innerCollecProxy.Row;
                        builder.Append(location + ASettingsDescriptionParser.IDENTIFIEREND + innerCollecProxy.Description + ASettingsDescriptionParser.SETTINGEND); 
                    }
                }
            }
            return null;
        }
        #endregion

        #region IDataModel
        /// <summary>
        /// Returns the full path of the first DataModel file found among the settings file's folder
        /// children, or null when there is no parent folder or no such file.
        /// </summary>
        private string FindExternalDataModel(DataFile df)
        {
            if (df == null)
            {
                return null;
            }

            var settingsFolder = df.Parent as DataFileFolder;
            if (settingsFolder == null)
            {
                return null;
            }

            var allSettings = settingsFolder.GetAllChildrenByType<DataFile>();

            if (allSettings == null)
            {
                return null;
            }

            foreach (var setting in allSettings)
            {
                if (setting.DataFileType == DataFileType.DataModel)
                {
                    return FileUtilities.GetFullPath(setting);
                }
            }

            return null;
        }
        #endregion

        #region STATIC HELPERS
        /// <summary>
        /// Starts from "&lt;settings name&gt;.txt" in the settings folder and asks
        /// FileUtilities.GetNextFileName for another name for as long as the proposed file already
        /// exists.
        /// </summary>
        private string ProposePrintFilePathInSettingsFolder(string settingsFilePath)
        {
            var fileExtention = "txt";
            var settingsFileName = Path.GetFileNameWithoutExtension(settingsFilePath);
            var path = Path.GetDirectoryName(settingsFilePath);
            var fileNamePath = FileUtilities.GetFileName(path, settingsFileName, fileExtention);

            while (File.Exists(fileNamePath))
            {
                fileNamePath = Studio.Data.Library.FileUtilities.GetNextFileName(path, settingsFileName, fileExtention);
            }

            return fileNamePath;
        }
        #endregion

    }
}
