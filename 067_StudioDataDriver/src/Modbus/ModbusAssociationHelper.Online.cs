using System;
using System.Diagnostics;
using Studio.Data.Driver.File.Modbus;

namespace Studio.Data.Driver.Modbus
{
    /// <summary>
    /// The type, model, model id and serial number of the connected equipment, read through the
    /// bridge.
    /// </summary>
    partial class ModbusAssociationHelper
    {
        /// <summary>
        /// Reads the names of the connected equipment and its model id; the serial number is read
        /// from the model's serial number cell where the model has one.
        /// </summary>
        protected override unsafe bool InitModelAndSerial()
        {
            sbyte* pDevName = null;
            sbyte* pModelName = null;
            int modelId = -1;
            try
            {
                if (AModbusErrorList.OK != AModbusDll.ModbusDeviceGetNamesCombine(&pDevName, &pModelName, &modelId, null))
                {
                    return false;
                }
                mOnlineRelayType = new string(pDevName);
                mOnlineRelayModel = new string(pModelName);
                mOnlineModelId = modelId.ToString();

                int cellAddress = new AModbusSingleSettingProvider().GetSerialNumberCellAddress(mOnlineRelayModel);
                if (cellAddress >= 0)
                {
                    int dataId = -1;
                    ModbusMenuCellValue value = new ModbusMenuCellValue();
                    if (AModbusErrorList.OK == AModbusDll.ModbusDeviceExtractSettingsCell(&dataId, cellAddress, &value))
                    {
                        mOnlineSerialNumber = new string(value.pstrValue);
                        AModbusDll.ModbusMenuCellDestroyValueStruct(&value);
                    }
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Modbus::ModbusAssociationHelper::InitModelAndSerial(): " + ex.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reads the connected equipment's names, model id and serial number for a connection
        /// test.
        /// </summary>
        public bool ReadModelAndSerial()
        {
            return InitModelAndSerial();
        }
    }
}
