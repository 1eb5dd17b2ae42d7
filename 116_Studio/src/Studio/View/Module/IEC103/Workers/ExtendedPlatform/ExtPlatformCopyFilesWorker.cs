/*
 * Moves each listed file from its source path to its destination path on disk and registers newly
 * created files in the data container under their target folder, reporting progress through status
 * messages. OnDoWork walks the list and hands each entry to the private DoWork, which copies,
 * deletes the source and inserts the record. Per-entry failures are counted as warnings instead of
 * stopping the loop. The worker counts as succeeded when at least one file was moved, and
 * base.OnDoWork runs only after all of this, from the finally block.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{
    public class ExtPlatformCopyFilesWorker : BackgroundOperation
    {
        private IDataFacade mDataFacade;
        private IDeviceProxy mDeviceProxy;
        /// <summary>
        /// Processed in list order; each entry supplies the source path, the destination path and
        /// the DataFileFolder that a new file record goes into.
        /// </summary>
        private List<CopyFile> mFilesToCopy;

        public ExtPlatformCopyFilesWorker(IDataFacade dataFacade, IDeviceProxy  device, List<CopyFile> filesToCopy)
        {
            mDataFacade = dataFacade;
            mDeviceProxy = device;
            mFilesToCopy = filesToCopy;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                bool hasWarning = false;
                bool operation = false;

                // These two early returns post no message and leave Succeeded unset, but the
                // finally block still calls base.OnDoWork.
                if (mDeviceProxy.Data == null)
                {
                    return;
                }

                if (! (mDeviceProxy.Data is DataDevice))
                {
                    return;
                }

                foreach (CopyFile copyFile in mFilesToCopy)
                {
                    try
                    {
                        string fileName = Path.GetFileName(copyFile.DestinationPath);
                        // An over-long destination is skipped without touching disk and is
                        // reported as a failed add, so it counts as a warning.
                        if (copyFile.DestinationPath.Length > FileUtilities.MAX_FILE_PATH)
                        {
                            base.ChangeMessage( string.Format("{0} : {1}...", LanguageResources.GetString("AddingAFile"), fileName));
                            base.ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
                            base.ChangeMessage(string.Format("{0} : {1} - {2}", LanguageResources.GetString("AddingAFile"), fileName, LanguageResources.GetString("OperationFail")));
                            hasWarning = true;
                            continue;
                        }

                        base.ChangeMessage( string.Format("{0} : {1}...", LanguageResources.GetString("AddingAFile"), fileName));
                        // A false result covers empty paths, a skipped run while the operation is
                        // already failed or canceled, I/O errors and a failed container insert.
                        if (!DoWork(copyFile.SourcePath, copyFile.DestinationPath, copyFile.Folder))
                        {
                            base.ChangeMessage(string.Format("{0} : {1} - {2}", LanguageResources.GetString("AddingAFile"), fileName, LanguageResources.GetString("OperationFail")));
                            hasWarning = true;
                        }
                        else
                        {
                            base.ChangeMessage(string.Format("{0} : {1} - {2} ", LanguageResources.GetString("AddingAFile"), fileName, LanguageResources.GetString("OperationSuccess")));
                            operation = true;
                        }
                    }
                    catch (Exception ex)
                    {
                        // An exception in one entry is logged and turned into a warning, so the
                        // remaining files are still processed.
                        EventLogger.Instance.WriteException(ex);
                        base.ChangeMessage(ex.Message);
                        hasWarning = true;
                    }
                }

                // One moved file is enough to succeed: with three files where two fail, Succeeded
                // is true and the summary says the operation ended with warnings. An empty list
                // leaves Succeeded false and posts no summary.
                base.Succeeded = operation;

                // When there are no warnings, no summary line is posted, because each file's
                // success message already stands.
                if (hasWarning)
                {
                    if (operation)
                    {
                        base.ChangeMessage(string.Format("{0}", LanguageResources.GetString("OperationEndedWithWarnings")));
                    }
                    else
                    {
                        base.ChangeMessage(string.Format("{0}", LanguageResources.GetString("OperationFail")));
                    }
                }

                return;
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                base.Succeeded = false;
                base.ChangeMessage(ex.Message);
                return;
            }
            finally
            {
                // Running base.OnDoWork in finally means it happens after the copy loop, even on
                // the early returns and on an outer exception.
                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// Returns true only when the file reached the destination and, where a record was needed,
        /// the record was inserted.
        /// </summary>
        private bool DoWork(string srcFullPath, string dstFullPath, DataFileFolder folder)
        {
            bool result = false;

            if (string.IsNullOrEmpty(srcFullPath) || string.IsNullOrEmpty(dstFullPath))
            {
                return false;
            }

            string fileName = Path.GetFileName(srcFullPath);

            try
            {
                // Once Succeeded is false or the operation is canceled, the remaining entries
                // return false without copying.
                if (base.Succeeded && !base.Canceled)
                {
                    // The record is named after the source file name, not the destination name.
                    DataFile file = new DataFile(-1, fileName, folder);

                    bool fileExist = false;
                    if (File.Exists(dstFullPath))
                    {
                        // Clearing attributes lets the overwriting File.Copy replace a read-only
                        // destination, which would otherwise throw.
                        File.SetAttributes(dstFullPath, FileAttributes.Normal);
                        fileExist = true;
                    }
                    File.Copy(srcFullPath, dstFullPath , true);
                    // Deleting the source after the copy turns the copy into a move.
                    File.Delete(srcFullPath);
                    
                    try
                    {
                        // A destination that already existed is assumed to be registered, so only
                        // new files, and only those with a folder, get a container record.
                        if (!fileExist && folder != null)
                        {
                            mDataFacade.MainContainer.Insert(file, folder);
                        }
                        result = true;
                    }
                    catch (Exception ex)
                    {
                        EventLogger.Instance.WriteException(ex);
                        base.ChangeMessage(ex.Message);
                        result = false;
                        // A failed insert removes a newly created destination so disk and
                        // container stay in step; an overwritten existing file is kept.
                        if (!fileExist)
                        {
                            File.Delete(dstFullPath);
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                base.ChangeMessage(ex.Message);
                result = false;
            }
             
            return result;
        }
    }
}
