using System;
using System.Diagnostics;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// The measurements the device offers, read from the bridge as readout settings.
    /// </summary>
    public partial class AModbusReadoutFile
    {
        /// <summary>
        /// Fills the possible settings with a setting for each measure cell of the bridge; each
        /// setting owns a copy of its cell.
        /// </summary>
        private unsafe Int32 GeneratePosibleSettingsCollection()
        {
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                return -1;
            }
            this.m_pPossibleSettingsCollection.Clear();
            int iGenericId = 0;
            global::ModbusMeasureCell* pCell = null;
            try
            {
                for (ModbusBool.EnumType first = ModbusBool.EnumType.bTrue;
                     MODBUS_OK == AModbusDll.ModbusGetFirstOrNextMeasureCell(&pCell, first) && null != pCell;
                     first = ModbusBool.EnumType.bFalse)
                {
                    global::ModbusMeasureCell* pCopy = (global::ModbusMeasureCell*)global::Module1.@new(sizeof(global::ModbusMeasureCell));
                    *pCopy = *pCell;
                    this.m_pPossibleSettingsCollection.Add(new AModbusMeasureSetting(iGenericId++, pCopy));
                }
            }
            catch (Exception pException)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusReadoutFile::GeneratePosibleSettingsCollection(): " + pException.Message);
                return -1;
            }
            return 0;
        }
    }
}
