/*
 * Converts a Courier settings file to a selected target type, model, language and data model.
 * Convert first creates a default settings file for the target in a temporary folder by running a
 * default-file worker and waiting for it. It then reads the original file as reference and the
 * default file as target, runs a file converter over the pair, writes the target, and copies it to
 * the destination under a name taken from the file's place in the storage. Each stage reports
 * through the inherited message callback and advances a quarter of the file's progress step. Any
 * failed stage reports a message and returns false; cancellation seen by a reader or the converter
 * is passed up through Cancel.
 */
using System;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System.Collections.Generic;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using System.Text;
using System.Threading.Tasks;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    public class CourierSettingsDocumentsConverter : AbstractSettingsDocumentsConverter
    {
        /// <summary>
        /// Used both to look up the driver manager and as the protocol type when copying related
        /// files.
        /// </summary>
        private const int CourierDriverTypeId = 1;

        /// <summary>
        /// Four IncrementProgress calls are made per conversion (two reads, convert, write), each
        /// with this divider, so together they add one full per-file step.
        /// </summary>
        private int mIncrementProgressDivider = 4;
        /// <summary>
        /// Set in Convert from the source file's parent device; used as the data model when reading
        /// the original file.
        /// </summary>
        private string mReferenceDataModelPath;
        private readonly string mSelectedType;
        private readonly string mSelectedModel;
        private readonly string mSelectedLang;
        private readonly string mSelectedDataModel;
        /// <summary>
        /// The same "type - model" string is the key given to the driver manager to find the
        /// expected data model file name.
        /// </summary>
        public override string TextRepresentation
        {
            get
            {
                return mSelectedType + " - " + mSelectedModel;
            }
        }

        public CourierSettingsDocumentsConverter(string selectedType, string selectedModel, string selectedLang, string selectedDataModel, DataFile srcFile, IDataFacade dataFacade, IFilesManager filesManager) : base(srcFile, dataFacade, filesManager)
        {
            mSelectedType = selectedType;
            mSelectedModel = selectedModel;
            mSelectedLang = selectedLang;
            mSelectedDataModel = selectedDataModel;
        }

        public override bool Convert(string dstFolderPath)
        {
            try
            {
                // With no parent device, the reference data model path stays null and the original
                // model shows as empty in the message.
                var dataDevice = OriginalFile.GetFirstParentByType<DataDevice>();
                mReferenceDataModelPath = dataDevice?.DataModelFullPath;
                // Show the conversion message
                var fileName = OriginalFile.Storage.Name + StorageUtils.GetElementStoragePath(OriginalFile, ".");
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(string.Concat(LanguageResources.GetString("ConvertingFile"), $": {StorageUtils.GetElementStoragePath(OriginalFile)}"));
                sb.AppendLine(string.Concat(LanguageResources.GetString("OriginalModelNumber"), $": {dataDevice?.PresentedModel}"));
                sb.AppendLine(string.Concat(LanguageResources.GetString("TargetModelNumber"), $": {TextRepresentation}"));
                sb.Append(string.Concat(LanguageResources.GetString("TargetFileName"), $": {fileName}."));
                ChangeMessage(sb.ToString());
                InitializeTemporaryPath();
                // The temp file keeps the original file name inside a fresh ticks-named folder.
                string tempFile = Path.Combine(mTemporaryFolderPath, OriginalFile.Name);
                //Create default settings file
                IDriverManager driverManager = this.DataFacade.Drivers.GetManager(CourierDriverTypeId);
                string expectedDatamodelName = string.Empty;

                // With no driver manager, or an empty type or model, the expected data model name
                // stays empty and the default file is created with it.
                if (driverManager != null && !string.IsNullOrEmpty(mSelectedType) && !string.IsNullOrEmpty(mSelectedModel))
                    expectedDatamodelName = driverManager.GetExpectedDataModelFilename(String.Concat(mSelectedType, " - ", mSelectedModel));

                ChangeMessage(string.Concat(LanguageResources.GetString("CreatingDefaultFile"), "..."));
                // The default file must exist first: ConvertCourierSettingsFile reads it as the
                // target, writes the converted result back to it, and that file is what gets
                // copied.
                if (!CreateDefaultFile(tempFile, expectedDatamodelName))
                {
                    ChangeMessage(string.Concat(LanguageResources.GetString("CouldNotCreateDefaultFile"), "."));
                    return false;
                }
                if (!ConvertCourierSettingsFile(FileUtilities.GetFullPath(OriginalFile), tempFile, mSelectedDataModel))
                {
                    ChangeMessage(string.Concat(LanguageResources.GetString("CouldNotConvertFile"), "."));
                    return false;
                }
                // The destination name is the storage name followed by the dot-joined element
                // path. Because the storage level adds an empty segment, that path starts with a
                // dot, e.g. storage Plant and path Sub1 > Dev7 > cfg give Plant.Sub1.Dev7.cfg.
                if (!CopyFileToDst(tempFile, Path.Combine(dstFolderPath, fileName), CourierDriverTypeId))
                {
                    ChangeMessage(string.Concat(LanguageResources.GetString("CouldNotCopyFileToDestinationFolder"), "."));
                    return false;
                }
                ChangeMessage(string.Concat(LanguageResources.GetString("FileConvertedSuccessfully"), "."));
                return true;
            }
            catch (Exception e)
            {
                // Exceptions, including an AggregateException from the blocked default-file task,
                // are logged and reported as a conversion failure.
                EventLogger.Instance.WriteException(e);
            }
            ChangeMessage(string.Concat(LanguageResources.GetString("CouldNotConvertFile"), "."));
            return false;
        }

        /// <summary>
        /// Runs the creation as a thread-pool task and blocks until it finishes, so Convert stays
        /// synchronous; an exception inside comes out of Wait as an AggregateException.
        /// </summary>
        bool CreateDefaultFile(string dstPath, string expectedDatamodelName)
        {
            Task<bool> result = Task.Run(() => CreateDefaultFileAsync(dstPath, expectedDatamodelName));
            result.Wait();
            return result.Result;
        }

        private bool CreateDefaultFileAsync(string dstPath, string expectedDatamodelName)
        {
            // A temporary device carrying only the target selections (id -1, the driver type, the
            // type, the model passed twice, the language, the data model and the expected data
            // model file name), from which the worker builds the default file at dstPath.
            DataDevice dataDevice = new DataDevice(-1, CourierDriverTypeId, string.Empty, string.Empty, mSelectedType, mSelectedModel, mSelectedModel, string.Empty, mSelectedLang, mSelectedDataModel, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, expectedDatamodelName, 0, false, string.Empty, string.Empty, string.Empty, string.Empty, null);

            using (CreateDefaultFileWorker worker = new CreateDefaultFileWorker(DataFacade, FilesManager, dataDevice, dstPath))
            {
                worker.MessageChanged += this.Worker_MessageChanged;
                worker.RunWorkerAsync();
                // Spins on the task's thread until the worker reports completion. The handler is
                // removed before the worker is disposed.
                do
                {
                    // Keep on waiting
                } while (!worker.IsCompleted);
                worker.MessageChanged -= this.Worker_MessageChanged;

                return worker.Succeeded;
            }
        }

        /// <summary>
        /// Forwards the worker's message only while it is still running; messages raised after
        /// completion are dropped.
        /// </summary>
        private void Worker_MessageChanged(object sender, BackgroundMessageEventArgs e)
        {
            var worker = sender as BackgroundOperation;
            if (worker != null && !worker.IsCompleted)
                ChangeMessage(worker.Message);
        }

        /// <summary>
        /// srcPath is the original file, read with the reference data model path; dstPath is the
        /// default file, read with the selected data model and later written. The nested using
        /// blocks dispose the converter and both files on every return path.
        /// </summary>
        bool ConvertCourierSettingsFile(string srcPath, string dstPath, string dstDataModel)
        {
            try
            {
                using (ACourierFile referenceFile = new ACourierFile())
                {
                    ChangeMessage($"{LanguageResources.GetString("ReadingReferenceFile")}...");
                    // Progress advances before each stage starts, so a stage that fails has still
                    // counted its quarter step.
                    IncrementProgress(mIncrementProgressDivider);
                    // Load the Courier reference file
                    if (!ReadFile(referenceFile, System.IO.Path.GetDirectoryName(srcPath), System.IO.Path.GetFileName(srcPath), this.mReferenceDataModelPath))
                    {
                        ChangeMessage(referenceFile.IsProccessCanceled()
                            ? LanguageResources.GetString("OperationAborted")
                            : LanguageResources.GetString("ErrorWhileReadingReferenceFile"));
                        return false;
                    }

                    using (ACourierFile targetFile = new ACourierFile())
                    {
                        ChangeMessage($"{LanguageResources.GetString("ReadingTargetFile")}...");
                        IncrementProgress(mIncrementProgressDivider);
                        // Load the Courier target file
                        if (!ReadFile(targetFile, System.IO.Path.GetDirectoryName(dstPath), System.IO.Path.GetFileName(dstPath), dstDataModel))
                        {
                            ChangeMessage(referenceFile.IsProccessCanceled()
                                ? LanguageResources.GetString("OperationAborted")
                                : LanguageResources.GetString("ErrorWhileReadingTargetFile"));
                            return false;
                        }
                        using (ACourierFileConverter converter = new ACourierFileConverter())
                        {
                            converter.ProgressChanged += OnConversionProgressChanged;
                            converter.ReferenceFile = referenceFile;
                            converter.TargetFile = targetFile;

                            // Worker cancellation reaches the converter through this handler;
                            // ReadFile hooks each file's handler the same way.
                            this.CancellationEventHandler += converter.ActionCanceled;

                            ChangeMessage($"{LanguageResources.GetString("ConvertingFile")}...");
                            IncrementProgress(mIncrementProgressDivider);
                            // Do the conversion
                            converter.Convert();

                            // A cancelled conversion also calls Cancel so the worker learns of it,
                            // and the target is not written.
                            if (converter.IsProccessCanceled())
                            {
                                Cancel();
                                ChangeMessage(LanguageResources.GetString("OperationAborted"));
                                return false;
                            }
                            // Log details first
                            var details = new List<string>();
                            // LogDetails and LogStatus fill the lists passed in; details are shown
                            // before the status lines.
                            converter.Report.LogDetails(details);
                            foreach (var detail in details)
                            {
                                ChangeMessage(detail);
                            }
                            
                            // Then show the conversion status
                            var statuses = new List<string>();
                            converter.Report.LogStatus(statuses);
                            // A non-zero ConvertedAlignedToStep marks the conversion as having
                            // warnings, which the worker turns into SuccessWithWarning.
                            if (converter.Report.ConvertedAlignedToStep != 0)
                                ConversionGeneratedWarnings = true;

                            foreach (var status in statuses)
                            {
                                ChangeMessage(status);
                            }

                            // Write the target file to its destination
                            ChangeMessage($"{LanguageResources.GetString("WritingTargetFile")}...");
                            IncrementProgress(mIncrementProgressDivider);
                            // Write returns an int code; anything other than ReturnValue.OK is
                            // reported as a write failure.
                            var writeResult = targetFile.Write();
                            if (writeResult != (int)ReturnValue.OK)
                            {
                                ChangeMessage(LanguageResources.GetString("ErrorWhileWritingTargetFile"));
                                return false;
                            }

                            return true;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }
            return false;
        }

        /// <summary>
        /// Used for both the reference and the target file despite the parameter name. A non-OK
        /// read returns false. A read that returned OK but was cancelled calls Cancel to tell the
        /// worker and also returns false.
        /// </summary>
        private bool ReadFile(ACourierFile referenceFile, string filePath, string fileName, string dataModel)
        {
            referenceFile.ProgressChanged += OnConversionProgressChanged;
            referenceFile.FilePath = filePath;
            referenceFile.FileName = fileName;
            referenceFile.DataModel = dataModel;
            this.CancellationEventHandler += referenceFile.ActionCanceled;

            var readResult = referenceFile.Read();
            if (readResult != (int)ReturnValue.OK)
            {
                return false;
            }
            if (referenceFile.IsProccessCanceled())
            {
                Cancel();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Progress events from the files and the converter arrive here and are dropped; overall
        /// progress moves only through IncrementProgress.
        /// </summary>
        private void OnConversionProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
        }

        /// <summary>
        /// The clone shares the facade and files manager but starts with warnings cleared and no
        /// reference data model path; the next Convert sets that path from the new source file.
        /// </summary>
        public override ISettingsDocumentsConverter Clone(DataFile newSrcFile)
        {
            return new CourierSettingsDocumentsConverter(mSelectedType, mSelectedModel, mSelectedLang, mSelectedDataModel, newSrcFile, DataFacade, FilesManager);
        }
    }
}
