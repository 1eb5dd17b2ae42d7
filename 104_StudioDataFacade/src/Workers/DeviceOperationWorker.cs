#region Using directives

using System;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Exceptions.FileVisitor;
using Studio.Infrastructure;
using DataConnectionFolder=Studio.Data.Model.Configuration.DataConnectionFolder;
using Studio.Data.Library.Container;

#endregion

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Runs one device operation in the background; Succeeded is reset to false at the start of
    /// every run and set true only when the operation completes.
    /// </summary>
    public class DeviceOperationWorker : BackgroundOperation
    {
        #region Fields

        private DeviceOperation mOperation;
        private IDeviceProxy mElementProxy;
        private DataDevice mElement;
        private IDataFacade mDataFacade;
        private IConnectionProxy mConnectionProxy;     

        #endregion

        /// <summary>
        /// Indicates the kind of operation to execute in the background.
        /// </summary>
        public enum DeviceOperation
        {
            AddDevice,
            AddDevicePort,
            ValidateSupport,
        }

        #region Constructors

        /// <summary>
        /// Create an instance of the class.
        /// </summary>
        /// <param name="dataFacade"></param>
        /// <param name="proxy"></param>
        /// <param name="connProxy"></param>
        /// <param name="operation"></param>
        public DeviceOperationWorker(IDataFacade dataFacade, IDeviceProxy proxy,IConnectionProxy connProxy, DeviceOperation operation)
        {
            mOperation = operation;
            mDataFacade = dataFacade;
            mElementProxy = proxy;
            // This constructor requires a non-null proxy, because the device is taken from its
            // TypedData.
            mElement = proxy.TypedData;
            mConnectionProxy = connProxy;
        }


        /// <summary>
        /// Create an instance of the class.
        /// </summary>
        /// <param name="dataFacade"></param>
        /// <param name="element"></param>
        /// <param name="connProxy"></param>
        /// <param name="operation"></param>
        public DeviceOperationWorker(IDataFacade dataFacade, DataDevice element, IConnectionProxy connProxy, DeviceOperation operation)
        {
            mOperation = operation;
            mDataFacade = dataFacade;
            mElement = element;
            mConnectionProxy= connProxy;

            // The proxy can be missing for a device not yet in the project; ValidateDeviceSupport
            // looks it up again after the insert.
            if (mDataFacade.Proxies.Contains(mElement))
            {
                mElementProxy = (IDeviceProxy)mDataFacade.Proxies[mElement];
            }
            else
            {
                mElementProxy = null;
            }

        }

        #endregion

        /// <summary>
        /// OnDoWork implementation
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Succeeded = false;
            switch (mOperation)
            {
                // AddDevice must run first, because ValidateDeviceSupport needs the proxy that
                // only exists once the device has been inserted.
                case DeviceOperation.AddDevice:
                    AddDevice();
                    ValidateDeviceSupport();
                    break;
                // AddDevicePort has an empty body, so this operation leaves Succeeded false.
                case DeviceOperation.AddDevicePort:
                    AddDevicePort();
                    break;
                case DeviceOperation.ValidateSupport:
                    ValidateDeviceSupport();
                    Succeeded = true;
                    break;
            }
        }

        /// <summary>
        /// Adds a new Device to an element.
        /// </summary>
        private void AddDevice()
        {
            // Without a selected element there is nowhere to insert the device, so it returns
            // quietly and Succeeded stays false.
            IElementProxy mSelectedProxy = mDataFacade.SelectedElement;
            if (mElement == null || mSelectedProxy==null)
                return;

            IElement lSelected = mSelectedProxy.Data;
            DataDevice lElement = mElement;

            try
            {
                if (lElement != null)
                {
                    // Checks if the connected device already exists.
                    if (ConnectionsManager.FindDevice(lSelected.Storage, lElement.Serial))
                    {
                        ChangeMessage(LanguageResources.GetString("TheConnectedDeviceAlreadyExists"), MessageBoxIcon.Error);
                        Succeeded = false;
                        return;
                    }

                    // Checks if it is a new template.
                    if (lElement.IsTemplate)
                    {
                        // If the device is a template, generate unique Id
                        lElement.IdTemplate = Guid.NewGuid().ToString();
                    }
                }

                // If the selected element cannot hold a device, the device goes into the storage
                // root instead.
                if (!lSelected.Elements.IsCompatible(mElement))
                    lSelected = lSelected.Storage;

                // Adds the Device to the selected element.
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingADevice")));
                // After this insert, any failure falls to the catch blocks below, which only the
                // path-too-long case undoes.
                mDataFacade.MainContainer.Insert(mElement, lSelected);

                // Processes Device name changes and adds a Slave if it is necessary.
                ProcessDevice(mElement);

                //Send the message to the datafacade in order to combine the other datafacades
                CommandManager.GetCommand("AddImportedDevice").Execute(mElement, new EventArgs());

                Succeeded = true;
            }
            catch (ParentContainsException)
            {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                Succeeded = false;
            }
            catch (DestinationPathIsTooLong)
            {
                // This rollback is best effort; an error while deleting is swallowed so the
                // failure messages are still shown.
                try
                {
                    mDataFacade.MainContainer.Delete(mElement, true);
                }
                catch
                {
                }
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
                Succeeded = false;
            }
            catch (FileVisitorException)
            {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                Succeeded = false;
            }
            catch (Exception)
            {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                Succeeded = false;
            }


        }


        /// <summary>
        /// Adds a new Device Port to an element.
        /// </summary>
        private void AddDevicePort()
        {

        }

        /// <summary>
        /// Validates device support.
        /// </summary>
        private void ValidateDeviceSupport()
        {
            // Without a proxy, validation is skipped silently rather than reported as a failure.
            if (mElementProxy == null)
            {
                if (mDataFacade.Proxies.Contains(mElement))
                {
                    mElementProxy = (IDeviceProxy)mDataFacade.Proxies[mElement];
                }
                else
                    return;

                if (mElementProxy == null)
                    return;
            }

            mDataFacade.ValidateDeviceSupport(mElementProxy);
        }

        private void ProcessDevice(DataDevice device)
        {
            // If the device is not properly configure then we dont need to create a new Device Port.
            if (device.ProtocolType == (int)ProtocolTypeEnum.Unknown)
                return;

            // Creates the Device Port.
            ChangeMessage(string.Format("{0}...",LanguageResources.GetString("AddingADevicePort")));
            // The port protocol is read from mElement, not from the device argument; in this class
            // both are the same object.
            DataDevicePort lDevicePort = new DataDevicePort(-1, mElement.ProtocolType, true, device);
            mDataFacade.MainContainer.Insert(lDevicePort, device);

            // Creates the Connection Folder for the Device Port.
            ChangeMessage(LanguageResources.GetString("Folder"));

            // The feature analysis runs before the folder search because the connection folder
            // under the new port is expected to come from it.
            mDataFacade.AnalyzeDeviceFeatures(device, lDevicePort);

            DataConnectionFolder lFolder = null;
            foreach (IElement lElement in lDevicePort.Elements)
            {
                lFolder = lElement as DataConnectionFolder;
                if (lFolder != null)
                    break;
            }
            // With no connection proxy or no connection folder, the port is kept without a
            // connection.
            if (lFolder != null&&mConnectionProxy!=null)
            {
                ChangeMessage(LanguageResources.GetString("NewConnection"));
                mDataFacade.MainContainer.Insert(mConnectionProxy.Data as IDatabaseElement, lFolder);
            }
        }



    }
}
