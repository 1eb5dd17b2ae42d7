/*
 * Checks whether a CID file in the project tree matches the device it sits under, as a background
 * operation run under a progress dialog. OnDoWork walks up from the file's data node to its
 * folder, port and device, and stops without a message if any link is missing or the device has no
 * device proxy. It then requires an associated device with a known minor software version and a
 * file that exists on disk. A driver manager for the device's protocol and folder type opens the
 * file as a CID wrapper, whose IsVerified result sets the message and Succeeded; the wrapper is
 * disposed on every path. OnRunWorkerCompleted marks the file proxy validated and supported only
 * after a successful, uncancelled run.
 */
using System;
using System.ComponentModel;
using System.IO;

using Melrovex.Globalization;

using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Facade.Workers;
using Studio.Data.Driver.Iec61850;

namespace Studio.Data.Facade.Workers
{
    public class Iec61850VerifyCidWorker : BackgroundOperationWithErrorList
    {
        private IFileProxy mFileProxy;
        /// <summary>
        /// Held only while OnDoWork runs; the finally block disposes it and resets it to null.
        /// </summary>
        private AIec61850CidFile mFile;

        public Iec61850VerifyCidWorker(IDataFacade dataFacade, IFileProxy fileProxy)
            : base(dataFacade)
        {
            mFileProxy = fileProxy;
            // Errors reported for this file proxy go to the operation's error list, tagged with
            // the Conversion source.
            InitErrorListWrapper(fileProxy, Data.Driver.AErrorListWrapper.ErrorListSource.Conversion);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            // The file must sit directly in a DataFileFolder whose parent is a DataDevicePort; any
            // other layout ends the run without a message.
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

            // IsVerified below needs the minor software version, which is empty until the device
            // has been managed over a connection.
            if (!device.IsAssociated || String.IsNullOrEmpty(dataDevice.DeviceMinorSoftwareVersion))
            {
                //There is device proxy however communication error occured during device management
                var message = String.Format(LanguageResources.CultureInformation, "{0}", LanguageResources.GetString("BeforeYouCanVerifyAnCIDFileYouMustConnectToTheRelay"));
                ChangeMessage(message);
                Succeeded = false; //This information for ProgressDialog that we want to show message
                return;
            }

            if (!System.IO.File.Exists(mFileProxy.Path))
            {
                var message = String.Format("{0}: {1}", LanguageResources.GetString("FileNotExistOnDisk"), mFileProxy.Path);
                Succeeded = false; //This information for ProgressDialog that we want to show message
                ChangeMessage(message);
                return;
            }

            try
            {
                var manager = DataFacade.Drivers.GetManager(dataDevice.ProtocolType, folder.FolderTypeId);
                // The cast throws if the manager returns another wrapper type; the general catch
                // below then only logs it.
                mFile = (AIec61850CidFile)manager.GetFileWrapper(mFileProxy.Path, dataDevice, FileFolderEnum.Cid, true);

                // The file is checked against the device's type, model and minor software version
                // together.
                if (mFile.IsVerified(dataDevice.Type, dataDevice.Model, dataDevice.DeviceMinorSoftwareVersion))
                {
                    ChangeMessage(String.Format("{0}.", LanguageResources.GetString("OperationSuccess")));
                    Succeeded = true;
                }
                else
                {
                    ChangeMessage(String.Format("{0}.", LanguageResources.GetString("ThisCIDFileDoesNotMatchDevice")));
                    Succeeded = false;
                }
            }
            catch (IOException)
            {
                ChangeMessage(LanguageResources.GetString("IOError"));
                Succeeded = false; //This information for ProgressDialog that we want to show message
            }
            catch (Exception ex)
            {
                // Unlike the IOException branch, no user message is set here; the exception only
                // goes to the event log.
                EventLogger.Instance.WriteException(ex);
                Succeeded = false; //This information for ProgressDialog that we want to show message
            }
            finally
            {
                if (mFile != null)
                {
                    mFile.Dispose();
                    mFile = null;
                }
            }

        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // A cancelled or failed run leaves the proxy's flags untouched.
                if (Succeeded && !Canceled)
                {
                    var validable = mFileProxy as IValidable;

                    if (validable != null)
                    {
                        validable.IsValidated = true; //CID is verified
                        validable.IsSupported = true; //CID is verified
                        // The selection is broadcast again after the flags change.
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
                // Runs in finally so the base completion happens even if updating the flags
                // throws.
                base.OnRunWorkerCompleted(e);
            }
        }
    }
}
