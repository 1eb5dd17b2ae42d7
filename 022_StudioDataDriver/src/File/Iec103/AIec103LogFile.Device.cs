using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.File.Iec103
{
    // The device side of the log files: the download of the log to FilePath\FileName, whether the
    // device keeps each kind of log, and the list of recordings the selecting logs offer.

    public abstract partial class AIec103LogFile
    {
        /// <summary>
        /// Downloads the log from the device to FilePath\FileName with the user comment and the
        /// device serial number; returns the bridge's code (0 when downloaded).
        /// </summary>
        public override unsafe int Download()
        {
            sbyte* pFullPath = Module1.ToAnsiString(Path.Combine(FilePath, FileName));
            sbyte* pUserComment = Module1.ToAnsiString(m_strUserComment ?? string.Empty);
            sbyte* pSerialNumber = Module1.ToAnsiString(m_strDeviceSerialNumber ?? string.Empty);
            try
            {
                fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
                {
                    return DownloadLogFile(pFullPath, pUserComment, pProgress, pCancel, pSerialNumber);
                }
            }
            finally
            {
                Module1.FreeAnsiString(pFullPath);
                Module1.FreeAnsiString(pUserComment);
                Module1.FreeAnsiString(pSerialNumber);
            }
        }

        /// <summary>
        /// Reads the recordings of a listen transfer into the list of available logs.
        /// </summary>
        protected unsafe void FillAvailableLogs(void* pListenTransfer)
        {
            const int maxInfo = 256;
            int count = AIec103FileDll.Iec103GetLogsCount(pListenTransfer);
            m_availableLogs = new string[Math.Max(count, 0)];
            sbyte* szInfo = stackalloc sbyte[maxInfo + 1];
            for (int i = 0; i < count; i++)
            {
                int iNr = 0;
                szInfo[0] = 0;
                AIec103FileDll.Iec103GetLogInfo(pListenTransfer, i, &iNr, szInfo, maxInfo);
                m_availableLogs[i] = new string(szInfo);
            }
        }
    }

    public partial class AIec103LogFileDiagnostic
    {
        protected override unsafe bool IsAvailable()
        {
            int available = 0;
            return AIec103FileDll.Iec103CheckDiagnosticLogAvailability(m_pFile.FileId, &available) == 0 && available != 0;
        }
    }

    public partial class AIec103LogFileMonitor
    {
        protected override unsafe bool IsAvailable()
        {
            int available = 0;
            return AIec103FileDll.Iec103CheckMonitoringSignalLogAvailability(m_pFile.FileId, &available) == 0 && available != 0;
        }
    }

    public partial class AIec103LogFileOperate
    {
        protected override unsafe bool IsAvailable()
        {
            int available = 0;
            return AIec103FileDll.Iec103CheckOperatingDataLogAvailability(m_pFile.FileId, &available) == 0 && available != 0;
        }
    }

    public partial class AIec103LogFileOverload
    {
        protected override unsafe bool IsAvailable()
        {
            int available = 0;
            return AIec103FileDll.Iec103CheckOverloadRecordingAvailability(m_pFile.FileId, &available) == 0 && available != 0;
        }

        /// <summary>
        /// Lists the overload recordings the device keeps; returns the bridge's code.
        /// </summary>
        public override unsafe int DownloadLogsList()
        {
            ReleaseResources();
            void* pLog = null;
            int result;
            fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
            {
                result = AIec103FileDll.Iec103CreateOverloadListenTransfer(m_pFile.FileId, &pLog, pProgress, pCancel);
            }
            if (result != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103LogFileOverload::DownloadLogsList(): Iec103CreateOverloadListenTransfer() failed: " + result);
                return result;
            }
            m_pOverloadLog = pLog;
            FillAvailableLogs(pLog);
            return 0;
        }
    }

    public partial class AIec103LogFileGroundFault
    {
        protected override unsafe bool IsAvailable()
        {
            int available = 0;
            return AIec103FileDll.Iec103CheckGroundFaultRecordingAvailability(m_pFile.FileId, &available) == 0 && available != 0;
        }

        /// <summary>
        /// Lists the ground fault recordings the device keeps; returns the bridge's code.
        /// </summary>
        public override unsafe int DownloadLogsList()
        {
            DestructListenLogFileGroundFault();
            void* pLog = null;
            int result;
            fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
            {
                result = AIec103FileDll.Iec103CreateGroundFaultListenTransfer(m_pFile.FileId, &pLog, pProgress, pCancel);
            }
            if (result != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103LogFileGroundFault::DownloadLogsList(): Iec103CreateGroundFaultListenTransfer() failed: " + result);
                return result;
            }
            m_pGroundFaultLog = pLog;
            FillAvailableLogs(pLog);
            return 0;
        }
    }
}
