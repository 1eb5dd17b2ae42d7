/*
 * Converts one Modbus settings file to a target model item. It logs the source and target, then
 * builds an AModbusFile from the parent device and the source file's folder and name. That object
 * writes the converted file into a temporary folder, and the result is copied to the destination
 * folder under the file's storage-relative path. If a companion ".txt" file exists beside the
 * temporary output, the conversion is flagged as having warnings and the file is copied next to
 * the result. The AModbusFile is disposed on every exit path, and exceptions end in a logged false
 * result.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System;
using System.IO;
using System.Linq;
using System.Text;
using Studio.Data.Facade.StorageManager;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    /// <summary>
    /// Modbus settings documents converter.
    /// </summary>
    public class ModbusSettingsDocumentsConverter : AbstractSettingsDocumentsConverter
    {

        #region Fields

        /// <summary>
        /// Target model item handed to the conversion; Clone reuses it for other source files.
        /// </summary>
        private readonly ACompatibleModelItem mDstModelItem;

        #endregion

        #region properties

        /// <summary>
        /// Falls back to an empty string when the target item has no model name, so log text never
        /// contains a null.
        /// </summary>
        public override string TextRepresentation => mDstModelItem.mModelName != null ? mDstModelItem.mModelName : "";
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the ModbusSettingsDocumentsConverter class.
        /// </summary>
        public ModbusSettingsDocumentsConverter(ACompatibleModelItem dstModelItem, DataFile srcFile, IDataFacade dataFacade, IFilesManager filesManager)
            : base(srcFile, dataFacade, filesManager)
        {
            mDstModelItem = dstModelItem;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Converts the settings document.
        /// </summary>
        public override bool Convert(string dstFolderPath)
        {
            // Update progress bar
            IncrementProgress(1);

            // Declared outside the try so the finally block can dispose it.
            AModbusFile modbusFile = null;

            // Every failure path ends with a message through ChangeMessage and a false result,
            // including exceptions.
            try
            {
                // Null when the file has no parent device; the model fields and the log line are
                // then left empty.
                var parentDevice = OriginalFile.GetFirstParentByType<DataDevice>();

                // Get file relative path
                var filePath = OriginalFile.Storage.Name + StorageUtils.GetElementStoragePath(OriginalFile, ".");

                // Log progress
                var mCurrentLogMessage = new StringBuilder();
                // The source path uses backslash separators, while the target name below uses dots
                // after the storage name.
                mCurrentLogMessage.AppendLine(LanguageResources.GetString("ConvertingFile") + ": " + StorageUtils.GetElementStoragePath(OriginalFile, "\\"));
                mCurrentLogMessage.AppendLine(LanguageResources.GetString("OriginalModelNumber") + ": " + parentDevice?.PresentedModel);
                mCurrentLogMessage.AppendLine(LanguageResources.GetString("TargetModelNumber") + ": " + TextRepresentation);
                mCurrentLogMessage.Append(LanguageResources.GetString("TargetFileName") + ": " + filePath + ".");

                ChangeMessage(mCurrentLogMessage.ToString());

                // Must run before mTemporaryFolderPath is read on the next line.
                InitializeTemporaryPath();
                string tempFilePath = Path.Combine(mTemporaryFolderPath, OriginalFile.Name);
                // Path checked for a warnings file once the conversion has run.
                string tempWarningFilePath = tempFilePath + ".txt";

                ChangeMessage(LanguageResources.GetString("CreatingDefaultFile") + "...");
                // Points at the folder and name of the source settings file, so the conversion
                // reads from the original location.
                modbusFile = new AModbusFile
                                 {
                                     Model = parentDevice?.Type,
                                     Type = parentDevice?.Model,
                                     FilePath = Path.GetDirectoryName(FileUtilities.GetFullPath(OriginalFile)),
                                     FileName = OriginalFile.Name
                                 };

                if (modbusFile == null)
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotCreateDefaultFile") + ".");
                    return false;
                }

                // Writes the converted file to the temporary path; the destination is only touched
                // by the copy below.
                modbusFile.ConvertTo(mDstModelItem, tempFilePath);

                // Copy converted file from temporary path to final folder
                var dstSettingsFilePath = Path.Combine(dstFolderPath, filePath);
                // The destination is dstFolderPath joined with the storage-relative path,
                // reproducing the storage's folder layout.
                if (!CopyFileToDst(tempFilePath, dstSettingsFilePath, 2))
                {
                    ChangeMessage(LanguageResources.GetString("CouldNotCopyFileToDestinationFolder") + ".");
                    return false;
                }

                if (System.IO.File.Exists(tempWarningFilePath))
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
                        System.IO.File.Copy(tempWarningFilePath, dstWarningFilePath);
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
            finally
            {
                // Runs on success, on early returns and after exceptions; the null check covers a
                // failure before construction.
                modbusFile?.Dispose();
            }

            ChangeMessage(LanguageResources.GetString("CouldNotConvertFile") + ".");
            return false;
        }

        /// <summary>
        /// Builds a converter with the same target model item for another source file.
        /// </summary>
        public override ISettingsDocumentsConverter Clone(DataFile newSrcFile)
        {
            return new ModbusSettingsDocumentsConverter(mDstModelItem, newSrcFile, DataFacade, FilesManager);
        } 
        #endregion
    }
}
