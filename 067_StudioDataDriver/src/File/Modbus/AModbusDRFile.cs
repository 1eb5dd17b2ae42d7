/*
 * Connects the driver's disturbance-record file to the native Modbus library. A record is
 * extracted from the device by its ID straight into a file on disk; Read reports success without
 * doing anything, and Write and Upload are refused. m_FileId holds the native list descriptor, and
 * ReleaseDescriptor destroys that list and resets the descriptor to -1. Every native call is
 * wrapped so that an exception becomes a debug message and leaves the preset -1 code, which the
 * check that follows treats as a failure. Dispose(true) releases the descriptor and resets the
 * native model ID before the base class disposes.
 */
using System;
using System.IO;
using Studio.Data.Driver.Modbus;
using System.Runtime.ExceptionServices;
using System.Diagnostics;

using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Comtrade.FileFormats;

namespace Studio.Data.Driver.File.Modbus
{
    public partial class AModbusDRFile : AFileDR
    {
        /// <summary>
        /// Native descriptor of the record list; any negative value counts as closed (see
        /// IsOpened).
        /// </summary>
        protected int m_FileId;

        private string m_strSingleFilePrefix;

        public AModbusDRFile()
        {
            m_FileId = -1;

            // If the FileFormatAsText setter throws, bInitialized stays false and the finally
            // block disposes the half-built object before the exception propagates.
            bool bInitialized = false;

            try
            {
                this.FileFormatAsText = string.Empty;
                bInitialized = true;
            }
            finally
            {
                if (!bInitialized)
                {
                    this.Dispose(true);
                }
            }
        }

        private void free_managed()
        {
            // The descriptor is released first, then the model ID is reset in the library; a
            // failed reset is only logged, so disposal continues.
            this.ReleaseDescriptor();

            try
            {
                AModbusDll.ModbusResetModelId();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::~AModbusDRFile(): " + ex.Message);
            }
        }

        public override int Read()
        {
            return (int)Error.NONE;
        }

        /// <summary>
        /// Writing a whole file is refused; single records are written through WriteSingleDR.
        /// </summary>
        public override int Write()
        {
            return (int)ErrorCodeEnum.NOT_SUPPORTED;
        }

        /// <summary>
        /// Asks the native library to extract the record with pDR.ID into FilePath combined with
        /// FileName. It returns MODBUS_BRIDGE_LIB_NOT_INITIALIZED when the bridge is down and
        /// FILE_WRITE_INVALID_PARAM for a null record or an empty path. It returns NONE when the
        /// process was canceled, whatever the library returned, FILE_WRITE when the library code is
        /// not OK, and NONE otherwise.
        /// </summary>
        public override unsafe int WriteSingleDR(IDisturbance pDR, bool bExtract)
        {
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR()...");
            Debug.Indent();

            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR" + "() end.");
                Debug.Flush();

                return (int)Error.MODBUS_BRIDGE_LIB_NOT_INITIALIZED;
            }

            int iExtractDRecordAt_ErrorCode;
            string strDestFullFileName;
            sbyte* pFullFilePath;

            iExtractDRecordAt_ErrorCode = -1;
            strDestFullFileName = string.Empty;

            // Combining two empty strings gives an empty string, which the check below rejects; a
            // null FilePath or FileName makes Path.Combine throw instead.
            strDestFullFileName = Path.Combine(this.FilePath, this.FileName);

            if (!string.IsNullOrEmpty(strDestFullFileName) && null != pDR)
            {
                if (string.IsNullOrEmpty(strDestFullFileName))
                {
                    pFullFilePath = (sbyte*)0;
                }
                else
                {
                    // The buffer from CPP.pchar is handed back through CPP.FreeAnsiString after
                    // the native call, on every path past this point.
                    pFullFilePath = CPP.pchar(strDestFullFileName);
                }

                // The code stays -1 if the native call throws, so the exception is then treated as
                // a write failure.
                iExtractDRecordAt_ErrorCode = -1;
                try
                {
                    iExtractDRecordAt_ErrorCode = AModbusDll.ModbusDeviceExtractDRecordAt((uint)pDR.ID, pFullFilePath, null);
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " + ex.Message);
                }

                // CONN_DEVICE_NOT_CONNECTED is kept out of this log line only; the check further
                // down still returns FILE_WRITE for it.
                if (AModbusErrorList.OK != iExtractDRecordAt_ErrorCode &&
                    AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != iExtractDRecordAt_ErrorCode)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " +
                        "AModbusDll::" + "ModbusDeviceExtractDRecordAt(pDR->ID, pFP, 0)" +
                        " failed [" + iExtractDRecordAt_ErrorCode.ToString() + "].");
                }

                CPP.FreeAnsiString(pFullFilePath);

                // Cancellation takes precedence over the native result: a canceled run returns
                // NONE even when the extraction failed.
                if (this.IsProccessCanceled() == true)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " +
                        "Operation canceled.");

                    Debug.Unindent();
                    Debug.Write(DateTime.Now.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR" + "() end.");
                    Debug.Flush();

                    return (int)Error.NONE;
                }

                if ((int)AModbusErrorList.OK != iExtractDRecordAt_ErrorCode)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " +
                        "ModbusDeviceExtractDRecordAt() failed [" + iExtractDRecordAt_ErrorCode.ToString() + "].");

                    Debug.Unindent();
                    Debug.Write(DateTime.Now.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR" + "() end.");
                    Debug.Flush();

                    return (int)Error.FILE_WRITE;
                }

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR" + "() end.");
                Debug.Flush();

                return (int)Error.NONE;
            }
            else
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR(): " + "Input params error i.e. param or full file path is null or empty.");

                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusDRFile::WriteSingleDR" + "() end.");
                Debug.Flush();

                return (int)Error.FILE_WRITE_INVALID_PARAM;
            }
        }

        public override int Upload()
        {
            return (int)ErrorCodeEnum.NOT_SUPPORTED;
        }

        /// <summary>
        /// Does nothing when no descriptor is open. Otherwise it asks the library to destroy the
        /// list and sets m_FileId to -1 even when the destroy call fails or throws, so the release
        /// is not attempted again.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            if (IsOpened())
            {
                int ErrorCode = -1;
                try
                {
                    ErrorCode = AModbusDll.ModbusDRListDestroy(this.FileId);
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::ReleaseDescriptor(): " + ex.Message);
                }

                if (AModbusErrorList.OK != ErrorCode)
                {
                    if (AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != ErrorCode)
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::ReleaseDescriptor(): " + "AModbusDll::" + "ModbusDRListDestroy(this->FileId)" + " failed [" + ErrorCode.ToString() + "].");
                    }

                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::ReleaseDescriptor(): " + "ModbusDRListDestroy() failed. Can't release file descriptor.");
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::ReleaseDescriptor(): " + "ModbusDRListDestroy() suceessed. File descriptor released.");
                }

                m_FileId = -1;
            }
        }

        /// <summary>
        /// A null value is ignored and keeps the current format. "Draft7" and "1991" select their
        /// formats, and any other text, including the empty string the constructor passes, falls
        /// back to COMTRADE_1991.
        /// </summary>
        public override string FileFormatAsText
        {
            set
            {
                if (null != value)
                {
                    if (0 == value.CompareTo("Draft7"))
                    {
                        m_ComTradeFormat = ComTradeFormat.COMTRADE_DRAFT7;
                    }
                    else if (0 == value.CompareTo("1991"))
                    {
                        m_ComTradeFormat = ComTradeFormat.COMTRADE_1991;
                    }
                    else
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::FileFormatAsText::set(): " + "incorrect file format. Changed to default (" + ComTradeFormat.COMTRADE_1991.ToString() + ").");
                        m_ComTradeFormat = ComTradeFormat.COMTRADE_1991;
                    }
                }
            }
        }

        /// <summary>
        /// Only a negative FileId means closed; 0 counts as an open descriptor.
        /// </summary>
        public override bool IsOpened()
        {
            return (FileId < 0) ? false : true;
        }

        public int FileId
        {
            get
            {
                return m_FileId;
            }
        }

        /// <summary>
        /// Asks the library whether the device model supports disturbance records. OK returns true.
        /// Any other code, including the -1 left by an exception, is stored in m_ErrorCode and
        /// returns false; CONN_DEVICE_NOT_CONNECTED is only kept out of the failure log.
        /// </summary>
        public override bool IsFileSupported()
        {
            int ErrorCode = -1;
            try
            {
                ErrorCode = AModbusDll.ModbusCheckDRsSupport(this.ModelID);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::IsFileSupported(): " + ex.Message);
            }

            if (AModbusErrorList.OK != ErrorCode)
            {
                if (AModbusErrorList.CONN_DEVICE_NOT_CONNECTED != ErrorCode)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::IsFileSupported(): " + "AModbusDll::" + "ModbusCheckDRsSupport(this->ModelID)" + " failed [" + ErrorCode.ToString() + "].");
                }
            }
            else
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::IsFileSupported(): " + "Extracting Events is supported.");
                return true;
            }

            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusDRFile::IsFileSupported(): " + "Extracting Events is NOT supported.");

            m_ErrorCode = ErrorCode;

            return false;
        }

        /// <summary>
        /// The finally block makes sure base.Dispose(true) runs even if releasing the descriptor or
        /// resetting the model ID throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool A_0)
        {
            if (A_0)
            {
                try
                {
                    this.free_managed();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
    }
}
