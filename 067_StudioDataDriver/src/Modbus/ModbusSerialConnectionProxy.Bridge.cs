using System;
using System.Diagnostics;
using System.Text;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Modbus
{
    /// <summary>
    /// The serial link of the bridge: its parameter block, the communication libraries and the
    /// connection to the equipment.
    /// </summary>
    public partial class ModbusSerialConnectionProxy
    {
        public unsafe ModbusSerialConnectionProxy(DataSerialConnection element)
            : base(element)
        {
            m_pConnectionParameters = (ModbusConnParameters*)Module1.@new(sizeof(ModbusConnParameters));
            mCommunicationLibraryLoaded = false;
            mModelID = -1;
        }

        /// <summary>
        /// Copies the connection's port settings into the parameter block; the name and value are
        /// not used, every parameter is taken from the connection.
        /// </summary>
        protected unsafe int SetParam(string name, string value)
        {
            DataSerialConnection connection = TypedData;
            byte[] port = Encoding.Default.GetBytes(connection.Port ?? string.Empty);
            int length = Math.Min(port.Length, 31);
            for (int i = 0; i < length; i++)
            {
                m_pConnectionParameters->mPort[i] = (sbyte)port[i];
            }
            m_pConnectionParameters->mPort[length] = 0;
            m_pConnectionParameters->mBaudRate = connection.BaudRate;
            m_pConnectionParameters->mParity = connection.Parity;
            m_pConnectionParameters->mDataBits = connection.DataLen;
            m_pConnectionParameters->mStopBits = connection.StopBits;
            m_pConnectionParameters->mAddress = connection.Address;
            m_pConnectionParameters->mTransmitDelay = connection.TransmitDelay;
            return (int)Error.OK;
        }

        /// <summary>
        /// Loads the communication libraries, applies the parameters and connects to the
        /// equipment.
        /// </summary>
        public override unsafe bool Open()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                mOpenConnectionResult = OpenConnectionResultEnum.Error;
                return false;
            }
            if (IsConnectionOpened)
            {
                return true;
            }

            int ErrorCode = -1;
            try
            {
                if (!IsCommunicationLibraryLoaded)
                {
                    ErrorCode = AModbusDll.ModbusLoadLibraries(null);
                    IsCommunicationLibraryLoaded = AModbusErrorList.OK == ErrorCode;
                }
                if (IsCommunicationLibraryLoaded)
                {
                    ErrorCode = Setup();
                    if ((int)Error.OK == ErrorCode)
                    {
                        ErrorCode = AModbusDll.ModbusDeviceConnectToEquipment(null);
                    }
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::Open(): " + ex.Message);
                ErrorCode = -1;
            }

            mIsConnectionOpened = AModbusErrorList.OK == ErrorCode;
            mOpenConnectionResult = mIsConnectionOpened ? OpenConnectionResultEnum.Success : OpenConnectionResultEnum.Error;
            return mIsConnectionOpened;
        }

        /// <summary>
        /// Unloads the communication libraries loaded by Open.
        /// </summary>
        private unsafe void UnLoadLibs()
        {
            if (!IsCommunicationLibraryLoaded)
            {
                return;
            }
            try
            {
                AModbusDll.ModbusUnLoadLibraries(null);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusSerialConnectionProxy::UnLoadLibs(): " + ex.Message);
            }
            IsCommunicationLibraryLoaded = false;
        }
    }
}
