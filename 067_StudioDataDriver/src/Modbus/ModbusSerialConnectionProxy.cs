/*
 * Adapts a serial connection proxy to the native Modbus library. Setup pushes the connection
 * parameters into the library, Test opens the link, registers the device model ID and reads model
 * and serial number to confirm a device answers, and Close disconnects from the equipment before
 * unloading libraries. Setup and Test first check that DriverManager reports the bridge library
 * initialized. Both restore the open or closed state they found: Setup reopens a connection it had
 * to drop, and Test closes only a connection it opened itself.
 */
using System;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Diagnostics;
using Studio.Data.Model.Configuration.Connection;
using System.Runtime.ExceptionServices;

namespace Studio.Data.Driver.Modbus
{
    public partial class ModbusSerialConnectionProxy : SerialConnectionProxy, IDisposable
    {
        /// <summary>
        /// Unmanaged parameter block owned by this object and passed to ModbusConnSetParams; a null
        /// pointer means nothing is owned, and free_unmanaged then returns early.
        /// </summary>
        private unsafe ModbusConnParameters* m_pConnectionParameters;
        private bool mCommunicationLibraryLoaded;
        private int mModelID;

        protected bool IsCommunicationLibraryLoaded     { get { return mCommunicationLibraryLoaded; } set { mCommunicationLibraryLoaded = value; } }
        protected int ModelID                           { get { return mModelID; } set { mModelID = value; } }

        private void free_managed()
        {
            // Managed and unmanaged cleanup are the same here, so both Dispose paths end in
            // free_unmanaged.
            free_unmanaged();
        }

        private unsafe void free_unmanaged()
        {
            int ConnDescr;

            if ((ModbusConnParameters*)0 == m_pConnectionParameters)
            {
                return;
            }

            // A zero descriptor means no native connection exists, so only the structure is
            // deleted.
            ConnDescr = m_pConnectionParameters->mConnDescr;

            if (0 != ConnDescr)
            {
                AModbusDll.ModbusConnDestroy(ConnDescr);
                m_pConnectionParameters->mConnDescr = 0;
            }

            CPP.delete(m_pConnectionParameters);
            // Nulling the pointer makes a second call return at the first check instead of
            // deleting the block twice.
            m_pConnectionParameters = (ModbusConnParameters*)0;

            // Close runs only when a parameter block existed; it also disconnects from the
            // equipment and unloads libraries.
            this.Close();
        }

        /// <summary>
        /// Setup returns these values cast to int: OK is 0 and the failures follow in declaration
        /// order.
        /// </summary>
        public enum Error
        {
            OK,
            LibraryNotInitialized,
            SettingParamsFailed,
            ConnectingFailed
        }

        public override int ProtocolType
        {
            get
            {
                return (int)ProtocolTypeEnum.MODBUS;
            }
        }

        /// <summary>
        /// Reconfigures the native connection. An open connection is dropped first, and after the
        /// parameters are applied it is reopened. It returns LibraryNotInitialized,
        /// SettingParamsFailed when the library rejects the parameters, ConnectingFailed when the
        /// reopen fails, and OK otherwise.
        /// </summary>
        public override unsafe int Setup()
        {
            int ErrorCode;
            bool ConnectionWasOpened;

            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup()...");
            Debug.Indent();

            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup" + "() end.");
                Debug.Flush();

                return (int)Error.LibraryNotInitialized;
            }

            ConnectionWasOpened = IsConnectionOpened;

            if (ConnectionWasOpened)
            {
                CloseVirtualConnection();
            }

            this.SetParam(null, null);

            ErrorCode = -1;

            try
            {
                ErrorCode = AModbusDll.ModbusConnSetParams(m_pConnectionParameters);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup(): " + ex.Message);
            }

            // CONN_DEVICE_NOT_CONNECTED is accepted alongside OK, so parameters can be set while
            // no device answers; an exception leaves -1, which fails here.
            if (AModbusErrorList.OK != ErrorCode && AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != ErrorCode)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup(): " + "AModbusDll::" + "ModbusConnSetParams( *m_pConnectionParameters )" + " failed [" + ErrorCode.ToString() + "].");

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup" + "() end.");
                Debug.Flush();

                return (int)Error.SettingParamsFailed;
            }

            // Only a connection that was open on entry is reopened; one that was closed on entry
            // stays closed when the method ends.
            if (ConnectionWasOpened)
            {
                if (false == this.Open())
                {
                    Debug.Unindent();
                    Debug.Write(DateTime.Now.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup" + "() end.");
                    Debug.Flush();

                    return (int)Error.ConnectingFailed;
                }
            }

            Debug.Unindent();
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Setup" + "() end.");
            Debug.Flush();

            return (int)Error.OK;
        }

        /// <summary>
        /// Reports whether a device answers on this link. It returns true only when the model, type
        /// and model ID read by ModbusAssociationHelper are all non-empty. In that case serial,
        /// extended model and minor software version are copied to the nearest DataDevice parent. A
        /// connection that was closed on entry is closed again on every exit after it was opened
        /// here.
        /// </summary>
        public override unsafe bool Test()
        {
            ModbusAssociationHelper AssociationHelper;
            bool ConnectionWasOpened;
            DataDevice pTmpDevice;

            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test()...");
            Debug.Indent();

            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }

            ConnectionWasOpened = IsConnectionOpened;

            if (!ConnectionWasOpened)
            {
                if (!Open())
                {
                    return false;
                }
            }

            // The result bits start at none, gain CommLibraryOk once the link is confirmed open,
            // and gain DeviceFound only on success; for example, a failed model read leaves just
            // BitResult_CommLibraryOk.
            mTestConnectionResult = TestConnectionResultEnum.BitResult_None;

            if (false == this.IsConnectionOpened)
            {
                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }

            mTestConnectionResult = TestConnectionResultEnum.BitResult_CommLibraryOk;

            // SetModelID runs before ReadModelAndSerial, so the library already holds the model ID
            // when the helper reads; its failures are only logged and do not stop the test.
            SetModelID();

            if (this.Canceled)
            {
                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }

            if (this.Canceled)
            {
                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }

            AssociationHelper = new ModbusAssociationHelper(this);

            if (false == AssociationHelper.ReadModelAndSerial())
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test(): " + "Error: ModbusAssociationHelper::InitModelAndSerial() failed.");

                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }

            Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test(): " + "ModbusAssociationHelper::InitModelAndSerial() succeeded.");

            if (false == string.IsNullOrEmpty(AssociationHelper.Model()) &&
                false == string.IsNullOrEmpty(AssociationHelper.Type()) &&
                false == string.IsNullOrEmpty(AssociationHelper.ModelId()))
            {
                pTmpDevice = (DataDevice)Data.GetFirstParentByType(typeof(DataDevice));

                if (null != pTmpDevice)
                {
                    pTmpDevice.Serial = AssociationHelper.Serial();
                    pTmpDevice.ExtendedModel = AssociationHelper.ExtendedModel();
                    pTmpDevice.DeviceMinorSoftwareVersion = AssociationHelper.MinorSoftwareVersion();
                }

                mTestConnectionResult |= TestConnectionResultEnum.BitResult_DeviceFound;

                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return true;
            }
            else
            {
                if (!ConnectionWasOpened)
                {
                    Close();
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Test" + "() end.");
                Debug.Flush();

                return false;
            }
        }

        /// <summary>
        /// Drops the device link if it is open and then opens again; unlike Close, it neither
        /// unloads libraries nor calls the base Close.
        /// </summary>
        public override bool Reopen()
        {
            if (this.IsConnectionOpened)
            {
                CloseVirtualConnection();
            }

            return Open();
        }

        /// <summary>
        /// The order is: disconnect from the equipment and reset the model ID, then unload
        /// libraries, then let the base class close; the base class result is returned.
        /// </summary>
        public override bool Close()
        {
            CloseVirtualConnection();

            this.UnLoadLibs();

            return base.Close();
        }

        /// <summary>
        /// Converts the parent device's ModelId with Convert.ToInt32 and registers it with the
        /// library. For example, "12" gives 12. ModelID stays -1 when there is no DataDevice parent
        /// or when the conversion throws. If only the library call fails, ModelID keeps the
        /// converted value.
        /// </summary>
        private void SetModelID()
        {
            int ErrorCode;
            DataDevice pTmpDevice = (DataDevice)Data.GetFirstParentByType(typeof(DataDevice));

            this.ModelID = -1;

            if (null != pTmpDevice)
            {
                try
                {
                    this.ModelID = Convert.ToInt32(pTmpDevice.ModelId);

                    Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + "Seting ModelID [" + this.ModelID.ToString() + "]...");

                    ErrorCode = -1;
                    try
                    {
                        ErrorCode = AModbusDll.ModbusInitModelId(this.ModelID);
                    }
                    catch (Exception ex)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + ex.Message);
                    }

                    if (AModbusErrorList.OK != ErrorCode && AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != ErrorCode)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + "AModbusDll::" + "ModbusInitModelId(this->ModelID)" + " failed [" + ErrorCode.ToString() + "].");
                    }
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + ex.Message);
                    Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + "Convetion device->ModelId to string failed.");
                }

                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + "Seting ModelID successed.");
            }
            else
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::SetModelID(): " + "GetFirstParentByType() device is null.");
            }
        }

        /// <summary>
        /// Disconnects from the equipment and resets the model ID in the library, logging each
        /// failure only, then marks the connection closed; it returns true in every case.
        /// </summary>
        private bool CloseVirtualConnection()
        {
            /*  Signalizuje programu, ze bol dokonceny proces komunikacie
                s virtualnou jednotkou.
                Od tohoto bodu ostava program v stave bez komunikacie.   */
            int ErrorCode = -1;
            try
            {
                ErrorCode = AModbusDll.ModbusDeviceDisconnectFromEquipment();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::CloseVirtualConnection(): " + ex.Message);
            }

            if (AModbusErrorList.OK != ErrorCode && AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != ErrorCode)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::CloseVirtualConnection(): " + "AModbusDll::" + "ModbusDeviceDisconnectFromEquipment();" + " failed [" + ErrorCode.ToString() + "].");
            }

            try
            {
                AModbusDll.ModbusResetModelId();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::CloseVirtualConnection(): " + ex.Message);
            }

            // The flag is cleared even when the disconnect failed, so later checks of the open
            // state see the link as closed.
            mIsConnectionOpened = false;

            return true;
        }

        /// <summary>
        /// Both branches reach free_unmanaged, so the native descriptor and parameter block are
        /// released whether Dispose is called with true or false.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool A_0)
        {
            if (A_0)
            {
                this.free_managed();
            }
            else
            {
                this.free_unmanaged();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
