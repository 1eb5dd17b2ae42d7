using System;
using System.Collections.Generic;
using System.Diagnostics;

using Melrovex.Globalization;

using Studio.Data.Library;
using Studio.Data.Driver.Iec103;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// Base class for relay log downloads, backed by a native file handle that is opened from the
    /// device type, model and language.
    /// </summary>
    public abstract partial class AIec103LogFile : AFileTyped
    {
        protected bool m_bIsChecked;
        protected AIec103File m_pFile;
        protected bool m_bIsSelectionNecessary;

        /// <summary>
        /// List of available logs in a part of the log file received from the device.
        /// </summary>
        protected string[] m_availableLogs;
        /// <summary>
        ///  Selected log index to be downloaded.
        /// </summary>
        protected int m_selectedLogIdx;

        /// <summary>
        ///  Flag to indicate the silent mode, in which no unnecessary messages are displayed.
        /// </summary>
        protected bool m_bSilentMode;

        private string m_strUserComment;
        private string m_strDeviceSerialNumber;

        /// <summary>
        /// Checks availability of the archives.
        /// </summary>
        /// <returns>Returns true if availiable, else false</returns>
        protected abstract bool IsAvailable();

        /// <summary>
        /// Downloads the selected log file
        /// </summary>
        /// <param name="pFullPath">Path where the file has to be download</param>
        /// <param name="pUserComment">Comment provided by the user</param>
        /// <param name="pProgress">Progress of the download</param>
        /// <param name="pCancel">Cancel request</param>
        /// <param name="deviceSerialNumber"></param>
        /// <returns>Status code</returns>
        protected abstract unsafe int DownloadLogFile(sbyte* pFullPath, sbyte* pUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber);

        /// <summary>
        /// Constructor
        /// </summary>
        protected AIec103LogFile()
        {
            // If the constructor throws before completing, the finally block disposes the base
            // part.
            bool bResult = false;
            try
            {
                m_bIsChecked = false;

                // The file object is owned by this instance and is released in
                // DestructAIec103LogFile.
                m_pFile = new AIec103File();

                m_strUserComment = String.Empty;

                m_bIsSelectionNecessary = false;

                m_availableLogs = null;
                // Index 0 is only meaningful once a list of logs has been downloaded.
                m_selectedLogIdx = 0;

                // The module is not in silent mode
                m_bSilentMode = false;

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
        /// The descriptor must be released before Dispose, because the native side holds memory for
        /// file operations.
        /// </summary>
        private void DestructAIec103LogFile()
        {
            // Calling this function will cause relase of memories allocated in dll for file operations.
            m_pFile.ReleaseDescriptor();

            IDisposable dispose = m_pFile;
            if (dispose != null)
            {
                dispose.Dispose();
            }

        }

        /// <summary>
        /// Read the file.
        /// </summary>
        /// <returns>Result of the operation.</returns>
        public override int Read()
        {
            // Reading, writing and uploading are not offered for log files; each returns -1.
            return -1;
        }

        /// <summary>
        /// Write to the file.
        /// </summary>
        /// <returns>Result of the operation.</returns>
        public override int Write()
        {
            return -1;
        }

        /// <summary>
        /// Uploads the file.
        /// </summary>
        /// <returns>Result of the operation.</returns>
        public override int Upload()
        {
            return -1;
        }

        /// <summary>
        /// Left empty on purpose; the inner file's descriptor is released during dispose instead.
        /// </summary>
        public override void ReleaseDescriptor()
        {
        }

        /// <summary>
        /// Gets the open state of the file.
        /// </summary>
        /// <returns>True if it is open, else False.</returns>
        public override bool IsOpened()
        {
            // This only checks that the file object exists, not that the native file is open.
            return (m_pFile != null);
        }

        /// <summary>
        /// Creates the module that manages the log upload.
        /// </summary>
        /// <returns>Result of the operation.</returns>
        public bool IsSupported(DataDevice pDevice, string externalDatamodelPath)
        {
            // The checked flag is reset at each call and is never set to true in this method.
            m_bIsChecked = false;

            // the device might be null
            if (null != pDevice)
            {
                // All three fields are needed to create the file; if any is empty, the result is
                // false without touching the native layer.
                if (!string.IsNullOrEmpty(pDevice.Type)
                    && !string.IsNullOrEmpty(pDevice.Model)
                    && !string.IsNullOrEmpty(pDevice.Language))
                {
                    AIec103File pFile = m_pFile;

                    pFile.Type = pDevice.Type;
                    pFile.Model = pDevice.Model;
                    pFile.Language = pDevice.Language;
                    // An empty path is passed through as is.
                    pFile.SetExternalDatamodelPath(externalDatamodelPath);

                    int errorCode = pFile.Create();

                    // Any nonzero code from Create means the device is not supported.
                    if (0 != errorCode)
                    {
                        Debug.WriteLine(String.Format("{0}::{1}(): {2}",
                            "Studio::Data::Driver::File::Iec103::AIec103LogFile", "IsSupported",
                            "AIec103LogFile::IsSupported pFile->Create() failed."));
                        Debug.WriteLine(String.Format("{0}::{1}(): {2}", 
                            "Studio::Data::Driver::File::Iec103::AIec103LogFile", "IsSupported",
                            "Type: " + pFile.Type + "; Model: " + pFile.Model + "; Lang: " + pFile.Language));
                        return false;
                    }

                    Debug.WriteLine(String.Format("{0}::{1}(): {2}", 
                        "Studio::Data::Driver::File::Iec103::AIec103LogFile", "IsSupported",
                        "Creating a new file success."));

                    // A successful Create should leave the file open; if it is not open, support
                    // is refused.
                    if (!(pFile.IsOpened()))
                    {
                        Debug.WriteLine(String.Format("{0}::{1}(): {2}", 
                            "Studio::Data::Driver::File::Iec103::AIec103LogFile", "IsSupported",
                             "The pFile should be opened but is not!!!!"));
                        return false;
                    }

                    // The final answer comes from the subclass, once the file is open.
                    return IsAvailable();
                }
            }

            return false;
        }

        /// <summary>
        /// Downloads the list of available logs 
        /// </summary>
        /// <returns></returns>
        public virtual int DownloadLogsList()
        {
            // By default no list is downloaded and -1 is returned; subclasses may override this.
            return -1;
        }

        public bool IsSelectionNecessary { get { return m_bIsSelectionNecessary; } }

        #region Accessors

        public string UserComment
        {
            get { return m_strUserComment; }
            set { m_strUserComment = value; }
        }

        public string DeviceSerialNumber
        {
            get { return m_strDeviceSerialNumber; }
            set { m_strDeviceSerialNumber = value; }
        }

        public int LogsCount
        {
            // A null list counts as zero logs.
            get { return m_availableLogs == null ? 0 : m_availableLogs.GetLength(0); }
        }

        /// <summary>
        /// The index is not checked here; GetLogInfo does its own range check.
        /// </summary>
        public int LogIndexToDownload { set { m_selectedLogIdx = value; } }

        /// <summary>
        /// Gets the log info of the relative idx
        /// </summary>
        /// <param name="idx"></param>
        /// <returns></returns>
        public string GetLogInfo(int idx)
        {
            // An index out of range or a missing list returns null instead of throwing.
            if (m_availableLogs != null && idx >= 0 && idx < m_availableLogs.GetLength(0))
            {
                return m_availableLogs[idx];
            }

            return null;
        }

        #endregion


        #region Destructor/Finializer

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            // Only an explicit dispose frees the native file; the finalizer path leaves it alone.
            if (disposing)
            {
                try
                {
                    DestructAIec103LogFile();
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
