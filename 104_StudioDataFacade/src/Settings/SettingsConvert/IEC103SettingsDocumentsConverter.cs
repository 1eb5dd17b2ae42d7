/*
 * Converts one IEC 103 settings file to a chosen type, model and language. It logs the source and
 * target, resolves a data model file name from those three values, has AIec103File write the
 * converted file into a temporary folder, and copies the result into the destination folder under
 * the file's storage-relative path. If a companion ".txt" file exists beside the temporary output,
 * the conversion is flagged as having warnings and that file is copied next to the result. Any
 * exception is logged and turns into a false result with a failure message.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Facade.StorageManager;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    /// <summary>
    /// IEC103 settings documents converter.
    /// </summary>
    public class IEC103SettingsDocumentsConverter : AbstractSettingsDocumentsConverter
    {
        #region fields

        /// <summary>
        /// The selected type.
        /// </summary>
        private readonly string mSelectedType;

        /// <summary>
        /// The selected model.
        /// </summary>
        private readonly string mSelectedModel;

        /// <summary>
        /// Language passed along with type and model when resolving the data model file name.
        /// </summary>
        private readonly string mSelectedLang;

        #endregion

        #region properties

        /// <summary>
        /// Shown to the user as the target model; for example, type "A" and model "B" give "A - B".
        /// </summary>
        public override string TextRepresentation => mSelectedType + " - " + mSelectedModel;

        #endregion

        #region methods

        /// <summary>
        /// Initializes a new instance of the IEC103SettingsDocumentsConverter class.
        /// </summary>
        public IEC103SettingsDocumentsConverter(string type, string model, string language, DataFile srcFile, IDataFacade dataFacade, IFilesManager filesManager)
            : base(srcFile, dataFacade, filesManager)
        {
            this.mSelectedType = type;
            this.mSelectedModel = model;
            this.mSelectedLang = language;
        }

        /// <summary>
        /// Converts the settings document.
        /// </summary>
        public override bool Convert(string dstFolderPath)
        {
            // Every failure path ends with a message through ChangeMessage and a false result,
            // including exceptions.
            try
            {
                // Null when the file has no parent device; the log line then shows an empty
                // original model.
                var parentDevice = OriginalFile.GetFirstParentByType<DataDevice>();

                // Get file relative path
                var filePath = OriginalFile.Storage.Name + StorageUtils.GetElementStoragePath(OriginalFile, ".");

                // Log progress
                var currentLogMessage = new StringBuilder();
                // The source path uses backslash separators, while the target name below uses dots
                // after the storage name.
                currentLogMessage.AppendLine(LanguageResources.GetString("ConvertingFile") + ": " + StorageUtils.GetElementStoragePath(OriginalFile, "\\"));
                currentLogMessage.AppendLine(LanguageResources.GetString("OriginalModelNumber") + ": " + parentDevice?.PresentedModel);
                currentLogMessage.AppendLine(LanguageResources.GetString("TargetModelNumber") + ": " + TextRepresentation);
                currentLogMessage.Append(LanguageResources.GetString("TargetFileName") + ": " + filePath + ".");

                ChangeMessage(currentLogMessage.ToString());

                // Update progress bar
                IncrementProgress(1);

                // Must run before mTemporaryFolderPath is read on the next line.
                InitializeTemporaryPath();
                string tempFilePath = Path.Combine(mTemporaryFolderPath, OriginalFile.Name);
                // Path checked for a warnings file once the conversion has run.
                string tmpWarningFilePath = tempFilePath + ".txt";

                var tmpModelFullName = AIec103File.GetDataModelFullName(mSelectedType, mSelectedModel, mSelectedLang);
                // Only the file-name part of the resolved model path is handed to the converter.
                var tmpModelFileName = !string.IsNullOrEmpty(tmpModelFullName)
                    ? Path.GetFileName(tmpModelFullName)
                    : string.Empty;

                // An empty name stops the conversion before anything is written.
                if (string.IsNullOrEmpty(tmpModelFileName))
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotFindMatchingDataModelFile") + ".");
                    return false;
                }

                // Writes the converted file to the temporary path; the destination is only touched
                // by the copy below.
                AIec103File.ConvertSettingsFile(FileUtilities.GetFullPath(OriginalFile), tempFilePath, tmpModelFileName);

                // Copy converted file from temporary path to final folder
                var dstSettingsFilePath = Path.Combine(dstFolderPath, filePath);
                // The destination is dstFolderPath joined with the storage-relative path, so the
                // storage's folder layout is reproduced under dstFolderPath.
                if (!CopyFileToDst(tempFilePath, dstSettingsFilePath, 3))
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotCopyFileToDestinationFolder") + ".");
                    return false;
                }

                if (System.IO.File.Exists(tmpWarningFilePath))
                {
                    // Set before the copy, so warnings are reported even if copying the warning
                    // file fails.
                    ConversionGeneratedWarnings = true;
                    var dstWarningFilePath = dstSettingsFilePath + ".txt";
                    ChangeMessage(LanguageResources.GetString("ConversionGeneratedLogFile") + ": " + Path.GetFileName(dstWarningFilePath));
                    // A failure to copy the warning file is swallowed, so it cannot fail a
                    // conversion whose settings file was already copied.
                    try
                    {
                        System.IO.File.Copy(tmpWarningFilePath, dstWarningFilePath);
                    }
                    catch
                    {
                        // ignored
                    }
                }

                CleanupTemporaryPath();

                ChangeMessage(LanguageResources.GetString("FileConvertedSuccessfully") + ".");
                return true;
            }
            catch (Exception exc)
            {
                // After logging, execution falls through to the generic failure message below.
                EventLogger.Instance.WriteException(exc);
            }

            ChangeMessage(LanguageResources.GetString("CouldNotConvertFile") + ".");
            return false;
        }

        /// <summary>
        /// Builds a converter with the same target type, model and language for another source
        /// file.
        /// </summary>
        public override ISettingsDocumentsConverter Clone(DataFile newSrcFile)
        {
            return new IEC103SettingsDocumentsConverter(mSelectedType, mSelectedModel, mSelectedLang, newSrcFile, DataFacade, FilesManager);
        }

        #endregion
    }
}
