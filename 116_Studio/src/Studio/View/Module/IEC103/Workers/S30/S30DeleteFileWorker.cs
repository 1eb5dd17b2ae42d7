/*
 * Deletes a list of files from one server directory through the S30 driver. DeleteFileWork runs a
 * fixed sequence: test the link, reset cancel, connect, change to the directory, then delete each
 * file by the name in the first slot of its array. The first failing step ends the run with Error
 * and a message. Files deleted before a failure or cancellation stay deleted. The driver's
 * Disconnect in the finally runs on every path out of the try, including the failed link test.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Worker used for deleting files from SEG
    /// </summary>
    class S30DeleteFileWorker : AbstractS30Worker
    {
        /// <summary>
        /// The first element of each entry is the server file name; no other element is read here.
        /// </summary>
        private List<string[]> selectedFiles;
        private string currentPath;

        /// <summary>
        /// A constructor to the worker class, with a data facade and a list of 
        /// data files that will be delete
        /// </summary>
        /// <param name="facade">The target data facade</param>
        /// <param name="connProxy">The connection proxy for the delete process</param>
        /// <param name="selectedFiles">A collection of files that the worker will operate on</param>
        public S30DeleteFileWorker(IDataFacade facade, IConnectionProxy connProxy, List<string[]> selectedFiles, 
            string currentPath) : base(connProxy, facade)
        {
            this.selectedFiles = selectedFiles;
            // The directory is normalized with AppendSlashIfMissing before being passed to
            // ChangeDir.
            this.currentPath = FileUtilities.AppendSlashIfMissing(currentPath);
        }

        #region "Protected methods"

        /// <summary>
        /// A method that start the work of the worker
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Status = DeleteFileWork();
        }
        #endregion

        #region "Private methods"
        /// <summary>
        /// The work of the worker
        /// </summary>
        private BackgroundOperationStatus DeleteFileWork()
        {
            try
            {
                // A failed link test is logged and reported through the ConnectionFail error id
                // rather than through a message.
                if (TestConnection() == false)
                {
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }
                // ResetCancel is called on the proxy only after the link test has passed.
                ConnectionProxy.ResetCancel();

                // A cancel at any check point returns Error, even after some files were already
                // deleted.
                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                ChangeMessage(LanguageResources.GetString("DeletingFiles"));
                string errMsg;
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
                 // Stops at the first delete that fails; later files in the list are not
                 // attempted.
                 foreach (string[] file in selectedFiles)
                {
                    if (Canceled == true)
                        return BackgroundOperationStatus.Error;
                    string fileName = file[0] ;
                    ChangeMessage(string.Format("{0}: {1}" , LanguageResources.GetString("DeletingFile"), fileName));
                    if (DeleteFile(fileName, out errMsg) != 0)
                    {
                        ChangeMessage(errMsg);
                        return BackgroundOperationStatus.Error;
                    }
                }
                    
                
            }
            catch (Exception ex)
            {
                // Any exception is logged and ends the run with Error after two messages.
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(String.Format("{0}: {1}",
                    LanguageResources.GetString("Exception"), ex.Message));
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                return BackgroundOperationStatus.Error;
            }
            finally
            {
                Studio.Data.Driver.Iec103.S30.Iec103S30.Disconnect();
            }

            ChangeMessage(LanguageResources.GetString("OperationSuccess"));
            return BackgroundOperationStatus.Success;
        }
        #endregion
    }
}
