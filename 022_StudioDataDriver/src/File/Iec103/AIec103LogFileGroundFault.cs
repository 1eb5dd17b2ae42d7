/*
 * Specializes the IEC103 log file for ground fault recordings. The constructor marks that a log
 * selection is needed and clears the native transfer handle. DownloadLogFile passes the id of the
 * base class's already created and opened m_pFile to the native DLL, together with the target
 * path, to start the recording. Dispose first destroys this class's native handle and then lets
 * the base class release m_pFile.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
    public partial class AIec103LogFileGroundFault : AIec103LogFile
    {
        /// <summary>
        /// Native listen-transfer handle; when it is non-null it is destroyed through the DLL on
        /// dispose and reset to null, so a second dispose skips it.
        /// </summary>
        private unsafe void* m_pGroundFaultLog;

        public unsafe AIec103LogFileGroundFault()
            : base()
        {
            // Stays false if an assignment throws, so the finally block disposes the base object
            // before the exception leaves the constructor.
            bool bResult = false;
            try
            {
                m_bIsSelectionNecessary = true;
                m_pGroundFaultLog = null;

                bResult = true;
            }
            finally
            {
                if (!bResult)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Destructor
        /// </summary>
        private unsafe void DestructListenLogFileGroundFault()
        {
            if (m_pGroundFaultLog != null)
            {
                try
                {
                    // An exception here is only written to debug output, so disposal still
                    // continues; in that case the handle keeps its old value.
                    AIec103FileDll.Iec103DestroyListenTransfer(m_pGroundFaultLog);
                    m_pGroundFaultLog = null;
                }
                catch (Exception ex)
                {
                    Debug.WriteLine(String.Format("{0}::{1}(): {2}", 
                    "Studio::Data::Driver::File::Iec103::AIec103LogFileGroundFault", 
                    "~AIec103LogFileGroundFault", ex.Message));
                }
            }
        }

        unsafe protected override int DownloadLogFile(sbyte* pFullPath, sbyte* pUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber)
        {
            Debug.Assert(pFullPath != null);
            Debug.Assert(pUserComment != null);
            Debug.Assert(m_pFile != null);
            Debug.Assert(m_pFile.IsOpened());

            // Only the file id and the destination path reach the native call, and its int result
            // is returned unchanged as the status code.
            return AIec103FileDll.Iec103StartGroundFaultRecordingGui(m_pFile.FileId, pFullPath);
        }


        #region Destructor/Finializer

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // The finally block makes sure base disposal, which releases m_pFile, still
                    // runs if this cleanup throws.
                    DestructListenLogFileGroundFault();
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

        #endregion
    }
} 
