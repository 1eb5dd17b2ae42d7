/*
 * Extracts settings from a connected device into a file by running the external editor with
 * command-line arguments built from the connection. After checking the path and the connection, it
 * launches the editor through the base class and polls isRunning until the editor exits or the
 * operation is cancelled. The output file is deleted whenever the run ends unsuccessful or
 * cancelled, so a file remains only after a successful extraction.
 */
namespace Studio.Data.Facade.Workers.EProWorkers
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;

    using Melrovex.Globalization;

    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Data.Library.Device.Connection;
    using Studio.Data.Model.Configuration;
    using Studio.Data.Model.Configuration.Connection;
    using Studio.Logger;

    /// <summary>
    /// The eb pro extract settings worker.
    /// </summary>
    public class EProExtractSettingsWorker : EProAbstractWorker
    {
        /// <summary>
        /// The m connection proxy.
        /// </summary>
        private readonly IConnectionProxy mConnectionProxy;

        /// <summary>
        /// The m file path.
        /// </summary>
        private readonly string mFilePath;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="EProExtractSettingsWorker"/> class.
        /// </summary>
        /// <param name="filePath">
        /// The file path. 
        /// </param>
        /// <param name="proxy">
        /// The device address proxy. 
        /// </param>
        /// <param name="filesManager">
        /// The files manager. 
        /// </param>
        public EProExtractSettingsWorker(string filePath, IConnectionProxy proxy, IFilesManager filesManager)
            : base(filesManager)
        {
            this.mConnectionProxy = proxy;
            this.mFilePath = filePath;
        }

        /// <summary>
        /// The on do work.
        /// </summary>
        /// <param name="e">
        /// The e. 
        /// </param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The base work runs first; Succeeded is then reset so only a success exit code
                // handled by the base class can set it true.
                base.OnDoWork(e);

                this.Succeeded = false;

                if (string.IsNullOrEmpty(this.mFilePath))
                {
                    // Caught below, which logs it and leaves Succeeded false; with no path there
                    // is no file to delete.
                    throw new ArgumentException("Result file path is not set");
                }
                
                if (this.mFilePath.Length > FileUtilities.MAX_FILE_PATH)
                {
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("PathIsTooLong")));
                    // Returns with Succeeded false, so the finally block removes any file already
                    // at that path.
                    return;
                }

                if (this.mConnectionProxy == null)
                {
                    EventLogger.Instance.WriteError("Connection is not available");
                    this.ChangeMessage(LanguageResources.GetString("PleaseDefineConnection") + ".");
                    return;
                }

                // The file path is quoted so that spaces in it survive; connection arguments are
                // appended after the fixed switches.
                var eDRCFileCreationCmdArgs = new List<string> { string.Format("\"{0}\"", this.mFilePath), "/B:exit|noversion|noupdate", "/E" };

                // When the connection data is not a DataConnection, or is neither serial nor
                // Ethernet, no connection argument is added.
                var dataConnection = this.mConnectionProxy.Data as DataConnection;
                if (dataConnection != null)
                {
                    var dataSerialConnection = dataConnection as DataSerialConnection;
                    if (dataSerialConnection != null)
                    {
                        // A serial connection adds its port; for example, port COM3 gives /C:COM3.
                        eDRCFileCreationCmdArgs.Add("/C:" + dataSerialConnection.Port);
                    }
                    else
                    {
                        DataEthernetConnection dataEthernetConnection = dataConnection as DataEthernetConnection;
                        if (dataEthernetConnection != null)
                        {
                            // An Ethernet connection adds its address and its port; for example,
                            // port 502 gives /T:502.
                            eDRCFileCreationCmdArgs.AddRange(
                                new[] { "/A:" + dataEthernetConnection.EthernetAddress, string.Format("/T:{0}", dataEthernetConnection.EthernetPort) });
                        }
                    }
                }
                
                this.ChangeMessage(LanguageResources.GetString("Extracting") + "...");

                // The result is not checked: if the start fails, isRunning stays false, the loop
                // ends at once and Succeeded stays false.
                this.LaunchEPro(eDRCFileCreationCmdArgs);

                // Wait until the process is completed or canceled
                while (this.isRunning)
                {
                    // Returning here goes through the finally block, which deletes the output
                    // file.
                    if (this.Canceled)
                    {
                        return;
                    }
                }
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
                this.Succeeded = false;
            }
            finally
            {
                // Failure or cancel removes the output file; a failed delete is only logged and
                // does not change the result.
                if (!this.Succeeded || this.Canceled)
                {
                    try
                    {
                        // delete temporary eDRC file
                        if (File.Exists(this.mFilePath))
                        {
                            File.Delete(this.mFilePath);
                        }
                    }
                    catch (Exception delException)
                    {
                        EventLogger.Instance.WriteException(delException);
                    }
                }
            }
        }
    }
}
