using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// The disturbance record list of the device: extracted into FilePath\FileName, then loaded
    /// into the record collection.
    /// </summary>
    public partial class AModbusDRFile
    {
        /// <summary>
        /// Result codes of the disturbance record file.
        /// </summary>
        public new enum Error
        {
            NONE = 0,
            FILE_READ,
            FILE_WRITE,
            FILE_WRITE_INVALID_PARAM,
            EXTRACT_FAILED,
            MODBUS_BRIDGE_LIB_NOT_INITIALIZED
        }

        /// <summary>
        /// Extracts the list of records of the device to FilePath\FileName and loads it.
        /// </summary>
        public override unsafe int Download()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.MODBUS_BRIDGE_LIB_NOT_INITIALIZED;
            }
            string strFullFileName = Path.Combine(this.FilePath, this.FileName);
            if (string.IsNullOrEmpty(strFullFileName))
            {
                return (int)Error.FILE_WRITE_INVALID_PARAM;
            }
            this.ReleaseDescriptor();
            this.Collection.Clear();

            sbyte* pFullFilePath = CPP.pchar(strFullFileName);
            int iRet = -1;
            try
            {
                AModbusDll.ModbusInitModelId(this.ModelID);
                iRet = AModbusDll.ModbusDeviceExtractDRList(pFullFilePath, null);
                if (AModbusErrorList.OK == iRet && !this.IsProccessCanceled())
                {
                    int drLstId = -1;
                    iRet = AModbusDll.ModbusDRListLoad(pFullFilePath, &drLstId);
                    if (AModbusErrorList.OK == iRet)
                    {
                        m_FileId = drLstId;
                    }
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::Download(): " + ex.Message);
            }
            finally
            {
                CPP.FreeAnsiString(pFullFilePath);
            }

            if (this.IsProccessCanceled())
            {
                return (int)Error.NONE;
            }
            if (AModbusErrorList.OK != iRet)
            {
                m_ErrorCode = iRet;
                return (int)Error.EXTRACT_FAILED;
            }

            ModbusDRListDescription listDesc;
            if (AModbusErrorList.OK != AModbusDll.ModbusDRListGetDesc(this.FileId, &listDesc))
            {
                return (int)Error.FILE_READ;
            }
            for (uint i = 0; i < listDesc.RecordsCount; i++)
            {
                ModbusDRecordDescription recordDesc;
                if (AModbusErrorList.OK != AModbusDll.ModbusDRListGetRecordDescAt(this.FileId, i, &recordDesc))
                {
                    return (int)Error.FILE_READ;
                }
                AModbusDR record = new AModbusDR();
                record.Idx = (int)i;
                record.ID = recordDesc.ID;
                record.Title = new string(recordDesc.pstrTitle);
                this.Collection.Add(record);
            }
            return (int)Error.NONE;
        }
    }
}
