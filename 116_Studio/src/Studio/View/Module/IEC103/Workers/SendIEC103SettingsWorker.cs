/*
 * Extends the settings upload so that, for IEC 103 files, it detects whether the upload produced
 * or rewrote a log file. PreFileUpload resets the log state, looks up the log path and records a
 * baseline time, and PostFileUpload compares the log's last write time with that baseline. The two
 * hooks must run in that order around the upload, since they share the baseline and LogFile.
 */
using System;
using System.IO;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.View.Module.Device.Workers;

namespace Studio.View.Module.IEC103.Workers
{
    public class SendIEC103SettingsWorker : SendSettingsWorker
    {
        public bool IsLogCreated { get; private set; }

        public string LogFile { get; private set; }

        /// <summary>
        /// Baseline set in PreFileUpload: the existing log's last write time, or the current time
        /// when no log exists yet.
        /// </summary>
        private DateTime mLogCreationTime;

        public SendIEC103SettingsWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, AFileTyped fileToSend) : base(dataFacade, deviceProxy, folderProxy, fileToSend)
        {
        }

        public SendIEC103SettingsWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, IFileProxy fileToSend) : base(dataFacade, deviceProxy, folderProxy, fileToSend)
        {
        }

        protected override void PreFileUpload()
        {
            base.PreFileUpload();

            IsLogCreated = false;
            LogFile = string.Empty;

            // Files that are not IEC 103 files skip log tracking, leaving IsLogCreated false and
            // LogFile empty.
            var fileToSend = mTypedFileToSend as AIec103File;

            if (fileToSend == null)
            {
                return;
            }

            // note when file is created to compare with original file creation time
            // need this if file is overwritten

            mLogCreationTime = DateTime.Now;

            if (fileToSend != null)
            {
                LogFile = AIec103File.GetLogFileName();
            }

            if (string.IsNullOrEmpty(LogFile))
            {
                return;
            }

            if (File.Exists(LogFile))
            {
                // original log file creation time
                mLogCreationTime = File.GetLastWriteTime(LogFile);
            }
        }

        protected override void PostFileUpload()
        {
            base.PostFileUpload();

            if (string.IsNullOrEmpty(LogFile))
            {
                return;
            }

            if (!File.Exists(LogFile))
            {
                return;
            }

            // Any difference from the baseline counts, so a log first written during the upload
            // differs from the DateTime.Now baseline.
            if (File.GetLastWriteTime(LogFile).CompareTo(mLogCreationTime) == 0)
            {
                return;
            }

            // new log file is created or existing one is overwritten
            IsLogCreated = true;
        }
    }
}
