/*
 * Runs the external E-Pro editor as a background operation and turns its exit code into the
 * operation's messages and result. LaunchEPro builds an EProLauncher from the files manager,
 * subscribes OnEProExited and, once the process has started, sets isRunning. Derived workers poll
 * isRunning and Canceled to wait for the editor. OnEProExited maps the exit code to a message and
 * to Succeeded, then clears isRunning so that wait ends. Cancelling detaches the exit handler and
 * kills the process, so a killed editor never reports through the exit-code mapping.
 */
namespace Studio.Data.Facade.Workers.EProWorkers
{
    using System;
    using System.Collections.Generic;

    using Melrovex.Globalization;

    using Studio.Data.Facade.FilesManagement;
    using Studio.Logger;

    /// <summary>
    /// The e pro abstract worker.
    /// </summary>
    public class EProAbstractWorker : BackgroundOperation
    {
        /// <summary>
        /// The m files manager.
        /// </summary>
        private readonly IFilesManager mFilesManager;

        /// <summary>
        /// The e pro launcher.
        /// </summary>
        private EProLauncher eProLauncher;

        /// <summary>
        /// The is running.
        /// </summary>
        protected bool isRunning;

        /// <summary>
        /// Initializes a new instance of the <see cref="EProAbstractWorker"/> class.
        /// </summary>
        /// <param name="filesManager">
        /// The files manager. 
        /// </param>
        public EProAbstractWorker(IFilesManager filesManager)
        {
            this.mFilesManager = filesManager;
            // No launcher exists until LaunchEPro runs, which is why OnEProExited and
            // TerminateProcess check it for null.
            this.eProLauncher = null;
            this.isRunning = false;
        }

        /// <summary>
        /// The launch e pro.
        /// </summary>
        /// <param name="cmdParameters">
        /// The cmd parameters. 
        /// </param>
        /// <returns>
        /// The System.Boolean. 
        /// </returns>
        protected bool LaunchEPro(List<string> cmdParameters)
        {
            try
            {
                // Cleared first so that only a success code handled in OnEProExited can set it
                // true; a missing editor, a failed start or an exception all leave it false.
                this.Succeeded = false;
                // A new launcher is created on every call, so each launch starts with the
                // launcher's default exit code and no process.
                this.eProLauncher = new EProLauncher(this.mFilesManager);
                if (!this.eProLauncher.IsEProInstalled)
                {
                    this.ChangeMessage(LanguageResources.GetString("CouldNotFindVelraBexInEditors") + ".");
                    return false;
                }

                // Asks the launcher to drop the editor's studio lock while it starts the process;
                // the launcher restores the editor's setting after a successful start.
                this.eProLauncher.ForceStudioUnlock = true;
                // Subscribed before launching, so an editor that exits right after starting still
                // reaches OnEProExited.
                this.eProLauncher.Exited += this.OnEProExited;
                if (this.eProLauncher.Launch(cmdParameters))
                {
                    this.ChangeMessage(LanguageResources.GetString("ExternalEditorLaunchedPleaseWaitOrAbort") ?? string.Empty);
                    // Set only after a successful start; when the start fails it stays false, so a
                    // derived worker's wait loop ends at once.
                    this.isRunning = true;
                    return true;
                }
                
                this.ChangeMessage(LanguageResources.GetString("CouldNotLaunchVelraBexEditor") + ".");
            }
            catch (Exception err)
            {
                // Kills any process that may have started before the exception and detaches the
                // exit handler.
                this.TerminateProcess();

                this.ChangeMessage(err.ToString());
                this.ChangeMessage(LanguageResources.GetString("OperationFail"));
                EventLogger.Instance.WriteException(err);
                this.Succeeded = false;
            }

            return false;
        }

        /// <summary>
        /// The on e pro exited.
        /// </summary>
        /// <param name="sender">
        /// The sender. 
        /// </param>
        /// <param name="e">
        /// The e. 
        /// </param>
        protected void OnEProExited(object sender, EventArgs e)
        {
            try
            {
                // There is nothing to report when no launch has created a launcher.
                if (this.eProLauncher == null)
                {
                    return;
                }

                // Detached first so a second exit notification from the same launcher is not
                // handled again.
                this.eProLauncher.Exited -= this.OnEProExited;

                // Only Success and PartialOrderCodeMatch set Succeeded true; every other listed
                // code keeps the false value set in LaunchEPro, and most of them add a message. A
                // code not listed here changes nothing, so the operation ends unsuccessful with no
                // message.
                switch (this.eProLauncher.ExitCode)
                {
                    case EProUtils.ESResultCodes.Success:
                        this.ChangeMessage(LanguageResources.GetString("OperationSuccess") + ".");
                        this.Succeeded = true;
                        break;
                    case EProUtils.ESResultCodes.Failed:
                        this.ChangeMessage(LanguageResources.GetString("OperationFail") + ".");
                        break;
                    case EProUtils.ESResultCodes.Canecelled:
                        // A cancel reported by the editor marks the operation cancelled, and this
                        // case adds no message of its own.
                        Canceled = true;
                        break;
                    case EProUtils.ESResultCodes.ConnectionFailed:
                        this.ChangeMessage(LanguageResources.GetString("ConnectionFail") + ".");
                        break;
                    case EProUtils.ESResultCodes.OrderCodeMismatch:
                        this.ChangeMessage(LanguageResources.GetString("OrderCodeMismatch") + ".");
                        break;
                    case EProUtils.ESResultCodes.PartialOrderCodeMatch:
                        this.ChangeMessage(LanguageResources.GetString("PartialOrderCodeMismatch") + ".");
                        // A partial match still counts as success, but the next line sets a
                        // warning status.
                        this.Succeeded = true;
                        this.Status = BackgroundOperationStatus.SuccessWithWarning;
                        break;
                    case EProUtils.ESResultCodes.CouldNotReadOrderCodeFromDevice:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotReadOrderCodeFromDevice") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotReadDeviceMetadata:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotReadDeviceMetadata") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotSaveTemplateFile:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotSaveTemplateFile") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotCreateTemplateFile:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotCreateTemplateFile") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotFindFileToSend:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotFindFileToSend") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotFindConfigurations:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotFindConfigurations") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotFindType:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotFindTemplateWithMatchingType") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotFindVersion:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotFindTemplateWithMatchingVersion") + ".");
                        break;
                    case EProUtils.ESResultCodes.CouldNotFindTemplateFile:
                        this.ChangeMessage(LanguageResources.GetString("CouldNotFindTemplateFile") + ".");
                        break;
                    case EProUtils.ESResultCodes.DeviceRangeMismatch:
                        this.ChangeMessage(LanguageResources.GetString("DeviceRangeMismatch") + ".");
                        break;
                   
                    case EProUtils.ESResultCodes.EulaNotAccepted:
                        this.ChangeMessage(LanguageResources.GetString("EULANotAccepted") + ".");
                        break;
                }
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
            }
            finally
            {
                // Cleared in finally so the wait loop in derived workers ends even if reporting
                // the exit code throws.
                this.isRunning = false;
            }
        }

        /// <summary>
        /// The on run worker canceled.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            base.OnRunWorkerCanceled();
            this.ChangeMessage(LanguageResources.GetString("OperationCancelled") + ".");
            // Kills the editor so a cancelled operation does not leave it running; the exit this
            // causes does not go through the exit-code mapping.
            this.TerminateProcess();
        }

        /// <summary>
        /// The terminate process.
        /// </summary>
        private void TerminateProcess()
        {
            try
            {
                if (this.eProLauncher != null)
                {
                    // Detached before Kill so the resulting exit does not run OnEProExited and
                    // overwrite the cancelled state.
                    this.eProLauncher.Exited -= this.OnEProExited;
                    this.eProLauncher.Kill();
                }
            }
            catch (Exception err)
            {
                EventLogger.Instance.WriteException(err);
            }
            finally
            {
                // Cleared in finally so a waiting derived worker stops polling even if the kill
                // throws.
                this.isRunning = false;
            }
        }
    }
}
