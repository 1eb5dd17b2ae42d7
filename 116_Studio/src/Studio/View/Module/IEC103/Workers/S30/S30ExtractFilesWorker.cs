/*
 * Downloads selected files from one server directory into a local station folder and registers
 * each copy with the studio. For each file it checks that the local target stays inside the folder
 * and asks before overwriting. It then extracts the file into a temp file (converting .SFD files
 * to COMTRADE when requested) and copies the result, plus the .cfg, .dat and .hdr parts for
 * conversions. Temp files are removed in a per-file finally, and the driver is disconnected in an
 * outer finally. The result is Error unless at least one main file was copied. A failed part copy,
 * or an exception after a successful copy, turns Success into SuccessWithWarning.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Worker used for downloading files from SEG
    /// </summary>
    class S30ExtractFilesWorker : AbstractS30Worker
    {
        /// <summary>
        /// Each entry holds the name, date and time in elements 0, 1 and 2.
        /// </summary>
        private List<string[]> selectedFiles;
        private string currentPath;
        /// <summary>
        /// Conversion as requested by the caller; it is applied per file and only to .SFD names.
        /// </summary>
        private bool convertToComtrade;
        private IDataFacade mDataFacade;
        /// <summary>
        /// The local station folder that receives the files and their studio entries.
        /// </summary>
        private DataFileFolder mParent;

        /// <summary>
        /// A constructor to the worker class, with a data facade and a list of
        /// data files that will be downlad.
        /// </summary>
        /// <param name="facade">The target data facade</param>
        /// <param name="connProxy">The connection proxy for the download process</param>
        /// <param name="selectedFiles">A collection of files that the worker will operate on</param>
        /// <param name="currentPath">The server directory that contains the above files</param>
        /// <param name="convertToComtrade">Indicates whether to convert SFD files to COMTRADE</param>
        /// <param name="parent">Parent Folder in Studio (Station name in studio)</param>
        public S30ExtractFilesWorker(IDataFacade facade, IConnectionProxy connProxy, List<string[]> selectedFiles,
            string currentPath, bool convertToComtrade, DataFileFolder parent) : base(connProxy, facade)
        {
            this.selectedFiles = selectedFiles;
            this.currentPath = FileUtilities.AppendSlashIfMissing(currentPath);
            this.convertToComtrade = convertToComtrade;
            mDataFacade = facade;
            mParent = parent;
        }

        #region "Protected methods"

        /// <summary>
        /// A method that start the work of the worker
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Status = ExtractFiles();
        }
        #endregion

        #region "Private methods"
        /// <summary>
        /// The work of the worker
        /// </summary>
        private BackgroundOperationStatus ExtractFiles()
        {
            string errMsg;
            bool atLeastOne = false;
            // Set by a failed part copy and by any caught exception; it only matters when
            // atLeastOne is true.
            bool comtradeError = false;

            try
            {
                if (TestConnection() == false)
                {
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }
                ConnectionProxy.ResetCancel();

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                ChangeMessage(LanguageResources.GetString("ExtractingFiles"));
                if (Connect(out errMsg) != 0)
                {
                    ChangeMessage(errMsg);
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                if (ChangeDir(currentPath, out errMsg) != 0)
                {
                    ChangeMessage(errMsg);
                    return BackgroundOperationStatus.Error;
                }

                // A cancel returns Error at once, even after files were copied, because it
                // bypasses the atLeastOne check below.
                foreach (string[] file in selectedFiles)
                {
                    if (Canceled == true)
                        return BackgroundOperationStatus.Error;

                    bool tmpConvertToComtrade = convertToComtrade;

                    string fileName = file[0];
                    string fileDate = file[1];
                    string fileTime = file[2];

        // For example, with convertToComtrade true, REC01.sfd gives true, while REC01.txt gives
        // false and is extracted as it is.
        tmpConvertToComtrade = tmpConvertToComtrade && ".SFD".Equals(Path.GetExtension(fileName), StringComparison.InvariantCultureIgnoreCase);

                    string destinationFilePath = Path.Combine(FileUtilities.GetFullPath(mParent), fileName);
                    // Path.Combine returns a rooted fileName unchanged, so this check rejects
                    // rooted names as well as '..' escapes.
                    if (!IsPathInsideFolder(FileUtilities.GetFullPath(mParent), destinationFilePath))
                    {
                        ChangeMessage(String.Format(
                            LanguageResources.GetString("UnableToReadFile"), fileName));
                        continue;
                    }
                    // Plain concatenation relies on currentPath having passed through
                    // AppendSlashIfMissing in the constructor.
                    string serverFilePath = currentPath + fileName;
                    // The temp file is created before the overwrite question, so the finally
                    // removes it even when the user declines.
                    string tempFilePath = Path.GetTempFileName();
                    try
                    {

                    // Answering No skips the file without an error, so declining every file ends
                    // in Error.
                    if (IsContinueRegardlessFileExist(destinationFilePath) == true)
                    {
                        ChangeMessage(String.Format("{0}: {1}.",
                            LanguageResources.GetString("ExtractingFile"), fileName));

                        if (ExtractFile(serverFilePath, tempFilePath, tmpConvertToComtrade, fileDate, fileTime, out errMsg) != 0)
                        {
                            ChangeMessage(errMsg);
                            // This continue still runs the inner finally, which deletes the temp
                            // files.
                            continue;
                        }

                        if (Canceled == true)
                            return BackgroundOperationStatus.Error;

                        ChangeMessage(String.Format("{0}: {1}...",
                            LanguageResources.GetString("AddingAFile"), Path.GetFileName(destinationFilePath)));
                        string errMsgstd;
                        // A failed main copy is reported but sets neither atLeastOne nor
                        // comtradeError.
                        if (FileUtilities.FileCopyEx(tempFilePath, destinationFilePath, out errMsgstd) == false)
                        {
                            ChangeMessage(errMsgstd);
                        }
                        else
                        {
                            // Only this copy counts toward atLeastOne.
                            S30FileCreateEntry(destinationFilePath, fileName, fileDate, fileTime, mParent);
                            atLeastOne = true;

                            if (tmpConvertToComtrade)
                            {
                                // The parts lie next to the temp file with the same base name.
                                // Each part gets its own overwrite question, so a single file can
                                // prompt up to four times.
                                string sourceCfgFilePath = Path.ChangeExtension(tempFilePath, ".cfg");
                                string destinationCfgFilePath = Path.ChangeExtension(destinationFilePath, ".cfg");
                                ChangeMessage(String.Format("{0}: {1}...",
                                    LanguageResources.GetString("AddingAFile"), Path.GetFileName(destinationCfgFilePath)));
                                // Declining here skips only this part and does not mark a warning.
                                if (IsContinueRegardlessFileExist(destinationCfgFilePath) == true)
                                {
                                    string errmsgcfg;
                                    if (FileUtilities.FileCopyEx(sourceCfgFilePath, destinationCfgFilePath, out errmsgcfg) == false)
                                    {
                                        ChangeMessage(errmsgcfg);
                                        comtradeError = true;
                                    }
                                    else
                                    {
                                        S30FileCreateEntry(destinationCfgFilePath, fileName, fileDate, fileTime, mParent);
                                    }
                                }
                                string sourceDatFilePath = Path.ChangeExtension(tempFilePath, ".dat");
                                string destinationDatFilePath = Path.ChangeExtension(destinationFilePath, ".dat");
                                ChangeMessage(String.Format("{0}: {1}...",
                                    LanguageResources.GetString("AddingAFile"), Path.GetFileName(destinationDatFilePath)));
                                if (IsContinueRegardlessFileExist(destinationDatFilePath) == true)
                                {
                                    string errmsgdat;
                                    if (FileUtilities.FileCopyEx(sourceDatFilePath, destinationDatFilePath, out errmsgdat) == false)
                                    {
                                        ChangeMessage(errmsgdat);
                                        comtradeError = true;
                                    }
                                    else
                                    {
                                        S30FileCreateEntry(destinationDatFilePath, fileName, fileDate, fileTime, mParent);
                                    }
                                }
                                string srcFilePathHdr = Path.ChangeExtension(tempFilePath, ".hdr");
                                string destFilePathHdr = Path.ChangeExtension(destinationFilePath, ".hdr");
                                ChangeMessage(String.Format("{0}: {1}...",
                                    LanguageResources.GetString("AddingAFile"), Path.GetFileName(destFilePathHdr)));
                                if (IsContinueRegardlessFileExist(destFilePathHdr) == true)
                                {
                                    string errmsghdr;
                                    if (FileUtilities.FileCopyEx(srcFilePathHdr, destFilePathHdr, out errmsghdr) == false)
                                    {
                                        ChangeMessage(errmsghdr);
                                        comtradeError = true;
                                    }
                                    else
                                    {
                                        S30FileCreateEntry(destFilePathHdr, fileName, fileDate, fileTime, mParent);
                                    }
                                }

                            }
                        }
                    }
                    }
                    finally
                    {
                        // Runs for every file that passed the path check, including the continue
                        // and cancel exits.
                        S30CyclicSubstationScanWorker.DeleteTempFiles(tempFilePath);
                    }
                }
            }
            catch (Exception ex)
            {
                // Marks a warning so that files copied before the exception still give
                // SuccessWithWarning; with none copied the result is Error.
                comtradeError = true;
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(String.Format("{0}: {1}",
                    LanguageResources.GetString("Exception"), ex.Message));
                ChangeMessage(LanguageResources.GetString("OperationFail"));
            }
            finally
            {
                Studio.Data.Driver.Iec103.S30.Iec103S30.Disconnect();
            }

            // For example, two files copied with one failed .dat copy gives SuccessWithWarning.
            if (atLeastOne)
            {
                BackgroundOperationStatus result = BackgroundOperationStatus.Success;
                if (comtradeError)
                    result = BackgroundOperationStatus.SuccessWithWarning;
                return result;
            }

            return BackgroundOperationStatus.Error;
        }
        //overwrite?
        private bool IsContinueRegardlessFileExist(string destinationFilePath)
        {
            // Returns true when the target is absent or when the user answers Yes; the worker
            // blocks on WaitForUserChoice until the answer arrives.
            if (File.Exists(destinationFilePath) == true)
            {
                string message = string.Format(LanguageResources.GetString("FileAlreadyWxistOnDisc"), Path.GetFileName(destinationFilePath));
                string questionMessage = string.Format("{0}. {1}", message, LanguageResources.GetString("AreYouSureYouWantToOverwrite"));
                return WaitForUserChoice(questionMessage, BackgroundChoiceButtons.YesNo, false) == System.Windows.Forms.DialogResult.Yes;
            }
            return true;
        }

        /// <summary>
        /// The same check as in the scan worker: normalized full paths, a base with a trailing
        /// separator, and a case-insensitive prefix match.
        /// </summary>
        private static bool IsPathInsideFolder(string folder, string path)
        {
            string baseFull = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            baseFull = baseFull.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(path);
            return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }
        #endregion
    }
}
