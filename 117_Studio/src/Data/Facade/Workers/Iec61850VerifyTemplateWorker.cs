/*
 * Converts an MCL file in the project tree to the ICD template that matches its device, as a
 * background operation with user prompts. OnDoWork first asks the user to confirm, because
 * conversion may lose data. It then resolves the file's folder, port, device and device proxy, and
 * stops without a message when any link is missing. A device that is not associated or has no
 * minor software version may continue only if it is an IEC61850 device whose numeric model is 610
 * to 619. The wrapper finds a template id. If the file already carries that id, nothing changes.
 * Otherwise ConvertMclFile writes a temp file, any notes go to a log the user may open, and the
 * finally block puts the temp file in place of the original when Succeeded. OnRunWorkerCompleted
 * flags the proxy validated and supported after a successful, uncancelled run.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.Data.Facade.Workers;
using Studio.Data.Driver.Iec61850;
using Studio.MsgBox;

namespace Studio.Data.Facade.Workers
{
    public class Iec61850VerifyTemplateWorker : BackgroundOperationWithErrorList
    {
        private IFileProxy mFileProxy;
        /// <summary>
        /// Opened in OnDoWork and disposed in its finally block before the converted file replaces
        /// the original.
        /// </summary>
        private AIec61850MclFile mFile;
        /// <summary>
        /// The name is fixed and the log is written with append set to false, so each conversion
        /// overwrites the previous log in the temp folder.
        /// </summary>
        private readonly string mConversionLogFileName = "ConvertMCLFileLog.txt";

        public Iec61850VerifyTemplateWorker(IDataFacade dataFacade, IFileProxy fileProxy)
            : base(dataFacade)
        {
            mFileProxy = fileProxy;
            InitErrorListWrapper(fileProxy, Data.Driver.AErrorListWrapper.ErrorListSource.Conversion);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // The question comes before any lookup, so answering No sets Canceled and leaves the
            // file untouched; only DialogResult.No cancels, and any other result continues.
            var question = String.Format("{0}{1}{2}", LanguageResources.GetString("DuringMCLFileConversionDataMayBeLost"), Environment.NewLine, LanguageResources.GetString("DoYouWishToContinue"));
            if (WaitForUserChoice(question, BackgroundChoiceButtons.YesNo) == DialogResult.No)
            {
                ChangeMessage(String.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("No")));
                Canceled = true;
                return;
            }

            ChangeMessage(String.Format("{0}: {1}.", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("Yes")));

            var folder = mFileProxy.Data.Parent as DataFileFolder;

            if (folder == null)
            {
                return;
            }

            var port = folder.Parent as DataDevicePort;

            if (port == null)
            {
                return;
            }

            var dataDevice = port.GetFirstParentByType<DataDevice>();

            if (dataDevice == null)
            {
                return;
            }

            IDeviceProxy device;

            // A null entry or a proxy of another kind fails the type test and ends the run.
            if (DataFacade.Proxies[dataDevice] is IDeviceProxy)
            {
                device = DataFacade.Proxies[dataDevice] as IDeviceProxy;
            }
            else
            {
                return;
            }

            if (!device.IsAssociated || String.IsNullOrEmpty(dataDevice.DeviceMinorSoftwareVersion))
            {
                var isMclCompatible = false;

                // Example: Model "615" on an IEC61850 device parses to 615, which lies in [610,
                // 620), so conversion continues unconnected; "620", "61A" or an IEC103 device fall
                // through to the connect message.
                if (Int32.TryParse(dataDevice.Model, out int model) && dataDevice.ProtocolType == (int)ProtocolTypeEnum.IEC61850)
                {
                    if ( (model >= 610) && (model < 620))
                    {
                        isMclCompatible = true;
                    }
                }

                if (!isMclCompatible)
                {
                    //There is device proxy however communication error occured during device management
                    var message = String.Format(LanguageResources.CultureInformation, "{0}", LanguageResources.GetString("BeforeYouCanConvertAnMCLFileYouMustConnectToTheRelay"));
                    ChangeMessage(message);
                    Succeeded = false; //This information for ProgressDialog that we want to show message
                    return;
                }
            }

            // The file must exist before the wrapper is asked to open it.
            if (!System.IO.File.Exists(mFileProxy.Path))
            {
                var message = String.Format("{0}: {1}", LanguageResources.GetString("FileNotExistOnDisk"), mFileProxy.Path);
                Succeeded = false; //This information for ProgressDialog that we want to show message
                ChangeMessage(message);
                return;
            }

            // Stays empty unless a conversion was started; the finally block uses it and Succeeded
            // to decide whether to swap the converted file in.
            var tmp = String.Empty;

            try
            {
                var manager = DataFacade.Drivers.GetManager(dataDevice.ProtocolType, folder.FolderTypeId);
                // The cast throws if the manager returns another wrapper type; the general catch
                // only logs it.
                mFile = (AIec61850MclFile)manager.GetFileWrapper(mFileProxy.Path, dataDevice, FileFolderEnum.Mcl, true);

                var idTemplate = String.Empty;

                // The version-aware lookup is used when the version is known; devices let through
                // above without a connection take the model-only overload.
                if (!string.IsNullOrEmpty(dataDevice.DeviceMinorSoftwareVersion))
                {
                    idTemplate = mFile.FindTemplateByModel(dataDevice.Type, dataDevice.Model, dataDevice.DeviceMinorSoftwareVersion);
                }

                else
                {
                    idTemplate = mFile.FindTemplateByModel(dataDevice.Type, dataDevice.Model);
                }

                // An empty id means no template fits the device, and the else branch reports this
                // as a failure.
                if (!String.IsNullOrEmpty(idTemplate))
                {
                    // A match means the file already carries the template's id, so nothing is
                    // converted and tmp stays empty.
                    if (!mFile.CheckUniqueIdMatch(idTemplate))
                    {
                        ChangeMessage(String.Format("{0}...", LanguageResources.GetString("ConvertingMclFile")));

                        var outputErrors = String.Empty;
                        // GetTempFileName creates an empty file, so tmp is set before conversion;
                        // the finally block moves it over the original only when the run succeeded.
                        tmp = Path.GetTempFileName();

                        // Conversion notes come back through outputErrors, and the return code
                        // reports the outcome.
                        var retCode = mFile.ConvertMclFile(idTemplate, tmp, ref outputErrors);

                        // Codes 1 to 4 each set a specific message; any other nonzero code sets no
                        // message but still leaves Succeeded false below.
                        switch (retCode)
                        {
                            case 1:
                                ChangeMessage(LanguageResources.GetString("CannotOpenMclFile"));
                                break;
                            case 2:
                                ChangeMessage(LanguageResources.GetString("CannotOpenIcdFile"));
                                break;
                            case 3:
                                ChangeMessage(LanguageResources.GetString("CannotOpenOutputFile"));
                                break;
                            case 4:
                                ChangeMessage(LanguageResources.GetString("GeneralError"));
                                break;
                        }

                        // Only code 0 counts as success, and that decides whether the finally
                        // block swaps the file in.
                        Succeeded = (retCode == 0);

                        // Notes are logged whatever the return code was, so a failed conversion
                        // can still produce a log.
                        if (!String.IsNullOrEmpty(outputErrors))
                        {
                            AddErrorToErrorList(LanguageResources.GetString("DuringConversionALogFileWithNotes"));
                            var output = Path.Combine(Path.GetTempPath(), mConversionLogFileName);
                            // The header with device and file details goes before the raw notes in
                            // the same log file.
                            var fileContent = GetConversionLogFileHeader(dataDevice);
                            using (var writer = new StreamWriter(output, false) as TextWriter)
                            {
                                writer.Write(fileContent);
                                writer.Write(outputErrors);
                            }

                            // Answering No leaves the log in the temp folder without opening it.
                            var msgResult = StudioMessageBox.Show(String.Format("{0}{1}{2}", LanguageResources.GetString("DuringConversionALogFileWithNotes"), Environment.NewLine, LanguageResources.GetString("DoYouWishToReadThisFileNow")), LanguageResources.GetString("LogFile"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                            if (msgResult == DialogResult.Yes)
                            {
                                // The studio stays locked while the log is open in its default
                                // viewer; WaitForExit blocks this worker until that viewer closes.
                                // A viewer that was already running starts no process, so there is
                                // nothing to wait for.
                                CommandManager.GetCommand(CommandDefinitions.LockStudioSimple).Execute();
                                try
                                {
                                    var proc = new Process { StartInfo = new ProcessStartInfo { UseShellExecute = true, FileName = output } };
                                    if (proc.Start())
                                    {
                                        proc.WaitForExit();
                                    }
                                }
                                finally
                                {
                                    // Unlocking sits in finally so the studio is released even if
                                    // the viewer process fails to start.
                                    CommandManager.GetCommand(CommandDefinitions.UnlockStudio).Execute();
                                }
                            }
                        }
                    }

                    else
                    {
                        //If we find out that we have correct MCL internal ID.
                        ChangeMessage(LanguageResources.GetString("TheCorrectTemplateIsInUseNoChangesAreRequired"));
                        Succeeded = true;
                    }
                }

                else
                {
                    // A missing template counts as failure so the dialog does not report success
                    // when nothing was converted.
                    var message = String.Format(LanguageResources.CultureInformation, "{0}. {1}", LanguageResources.GetString("NoMatchingICDTemplateCanBeFound"), LanguageResources.GetString("UseTheTORVATRAToObtainSuitable"));
                    ChangeMessage(message);
                    Succeeded = false; //we don't want to show User dialog after operation which says that everything is OK even if convertion is not made
                }
            }
            catch (IOException)
            {
                ChangeMessage(LanguageResources.GetString("IOError"));
                Succeeded = false; //This information for ProgressDialog that we want to show message
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                Succeeded = false; //This information for ProgressDialog that we want to show message
            }
            finally
            {
                // The wrapper is disposed before the swap below deletes the file it was opened on.
                if (mFile != null)
                {
                    mFile.Dispose();
                    mFile = null;
                }

                // tmp is nonempty only once a conversion started, and Succeeded is still true only
                // if it returned 0 and nothing later threw.
                if (!String.IsNullOrEmpty(tmp) && Succeeded)
                {
                    try
                    {
                        // The original is deleted first because File.Move throws when the
                        // destination already exists.
                        System.IO.File.Delete(mFileProxy.Path);
                        System.IO.File.Move(tmp, mFileProxy.Path);
                    }
                    catch
                    {
                        ChangeMessage(LanguageResources.GetString("IOError"));
                        // A failed swap counts as failure, so OnRunWorkerCompleted does not mark
                        // the proxy validated.
                        Succeeded = false; //This information for ProgressDialog that we want to show message
                    }
                }
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Reached with Succeeded true after a conversion that was swapped in or when the
                // template already matched.
                if (Succeeded && !Canceled)
                {
                    var validable = mFileProxy as IValidable;

                    if (validable != null)
                    {
                        validable.IsValidated = true; //In view of the fact that when error occure we do not propose to convert, we should set validated and supported flag to true.
                        validable.IsSupported = true; //In view of the fact that when error occure we do not propose to convert, we should set validated and supported flag to true.
                        DataFacade.BroadcastSelection();
                    }
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Builds the "label: value" lines that open the conversion log, followed by a blank line,
        /// an explanatory sentence and another blank line; labels change by protocol (IEC61850 uses
        /// Model and FNumber, others DeviceModel and SerialNumber), and only IEC103 devices get a
        /// software reference line.
        /// </summary>
        private string GetConversionLogFileHeader(DataDevice device)
        {
            var sb = new StringBuilder();

            sb.Append(LanguageResources.GetString("Application") + ": ");
            sb.AppendLine("Tortenor Studio");

            sb.Append(LanguageResources.GetString("CreationDate") + ": ");
            // The local time at which the header is built is used as the creation date.
            sb.AppendLine(DateTime.Now.ToString("dd/MM/yyyy hh:mm"));

            sb.Append(LanguageResources.GetString("DeviceType") + ": ");
            sb.AppendLine(device.Type);

            if (device.ProtocolType == (int)ProtocolTypeEnum.IEC61850)
            {
                sb.Append(LanguageResources.GetString("Model") + ": ");
            }

            else
            {
                sb.Append(LanguageResources.GetString("DeviceModel") + ": ");
            }

            sb.AppendLine(device.Model);

            if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103)
            {
                sb.Append(LanguageResources.GetString("SoftwareReference") + ": ");
                sb.AppendLine(device.DeviceMinorSoftwareVersion);
            }

            if (device.ProtocolType == (int)ProtocolTypeEnum.IEC61850)
            {
                sb.Append(LanguageResources.GetString("FNumber") + ": ");
            }

            else
            {
                sb.Append(LanguageResources.GetString("SerialNumber") + ": ");
            }

            sb.AppendLine(device.Serial);

            sb.Append(LanguageResources.GetString("FileName") + ": ");
            // The path recorded is the original MCL file's path, not the temp output.
            sb.AppendLine(mFileProxy.Path);
            sb.AppendLine();
            sb.AppendLine(LanguageResources.GetString("ThisLogFileHasBeenGeneratedDuringMCLConv"));
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
