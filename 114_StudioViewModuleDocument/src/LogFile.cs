/*
 * Writes the CSV measurement log of a cyclic readout for one presenter, taking all its settings
 * from that presenter's LogFileConfiguration. InitLog picks the path and opens the stream. SaveLog
 * writes one entry per readout iteration and counts down the configured rows. CloseLog releases
 * the stream and, in measurement-folder mode, adds the new file to the data tree. The presenter's
 * worker job calls them in that order, with CloseLog always last.
 */
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using System;
using System.IO;
using System.Windows.Forms;

namespace Studio.View.Module.Document
{
    public partial class LogFile
    {
        /// <summary>
        /// Null whenever no log is open; SaveLog and CloseLog do nothing in that state.
        /// </summary>
        private StreamWriter logFileStream;
        private string logFilePath;
        private readonly DocumentReadoutPresenter Presenter;
        /// <summary>
        /// Rows still to be written; InitLog sets it from ProtocolRows.
        /// </summary>
        private int mCounter;

        /// <summary>
        /// Get or set the append flag of log file.
        /// </summary>
        public bool Append { get; set; }

        public bool NewFile { get; set; }

        /// <summary>
        /// Get or set the cancel flag of log file.
        /// </summary>
        public bool Cancel { get; set; }

        /// <summary>
        /// Set by the presenter when opening the log fails and cleared by InitLog on success;
        /// OnWorkComplete turns it into a failure.
        /// </summary>
        public bool CannotReadFile { get; set; }

        internal LogFile(DocumentReadoutPresenter presenter)
        {
            Presenter = presenter;
        }

        #region Save Log

        internal void SaveLog()
        {
            if (logFileStream == null)
            {
                return;
            }

            switch (Presenter.LogFileConfiguration.OutputFormat)
            {
                case OutputFormat.Lanscape:
                    SaveLogLandcape(logFileStream);
                    break;
                case OutputFormat.Portrait:
                    SaveLogPortrait(logFileStream);
                    break;
            }

            // Counted down after each entry, whatever the format. With ProtocolRows 10, the tenth
            // call clears IsCyclicReadout, so the loop ends after that iteration; a value of 0 or
            // less stops it after the first.
            mCounter--;

            if (mCounter <= 0)
            {
                Presenter.IsCyclicReadout = false;
            }
        }

        /// <summary>
        /// In without-unit mode every occurrence of the trimmed unit text is removed; for example,
        /// a value of 12.5 V with unit V becomes 12.5 followed by the leftover space.
        /// </summary>
        private string ValueToPresent(ISetting setting)
        {
            string value = setting.ValuePresentation;
            if (Presenter.LogFileConfiguration.OutputValue == OutputValue.WithOutItsUnit)
            {
                string unit = setting.Unit.Trim();

                if (!string.IsNullOrEmpty(unit))
                {
                    value = value.Replace(unit, string.Empty);
                }
            }

            return value;
        }

        #endregion

        #region Init Log
        internal void InitLog()
        {
            logFilePath = DetermineLogFilePath();

            if (string.IsNullOrEmpty(logFilePath))
            {
                // An empty path throws, so the presenter's catch can stop the readout and flag
                // CannotReadFile.
                throw new System.ArgumentException();
            }

            // Append decides whether an existing file is extended or overwritten.
            logFileStream = new StreamWriter(logFilePath, Append);
            Presenter.LogFile.CannotReadFile = false;
            mCounter = Presenter.LogFileConfiguration.ProtocolRows;
        }
        #endregion
        #region Close Log

        internal void CloseLog()
        {
            if (logFileStream == null)
            {
                return;
            }

            logFileStream.Dispose();
            logFileStream = null;

            // Uses the selection at close time to find the folder the new log sits in, and inserts
            // a DataFile entry with id -1 there; without a selected file or a parent folder,
            // nothing is added.
            if (Presenter.LogFileConfiguration.IsLogToMeasFolder)
            {
                IFileProxy file = Presenter.DataFacade.SelectedElement as IFileProxy;
                if (file == null)
                {
                    return;
                }

                DataFileFolder dataFileFolder = file.Data.GetFirstParentByType<DataFileFolder>();
                if (dataFileFolder == null)
                {
                    return;
                }

                DataFile logFile = new DataFile(-1, Path.GetFileName(logFilePath), dataFileFolder);
                Presenter.DataFacade.MainContainer.Insert(logFile, dataFileFolder);
            }
        }

        #endregion
        #region File Path

        private string DetermineLogFilePath()
        {
            string path = Presenter.LogFileConfiguration.LogFilePath;
            if (Presenter.LogFileConfiguration.IsLogToMeasFolder)
            {
                IFileProxy file = Presenter.DataFacade.SelectedElement as IFileProxy;
                if (file == null)
                {
                    return path;
                }

                // The log goes next to the currently selected file, which need not be the
                // template; if the selection is not a file, the configured path is used.
                path = System.IO.Path.Combine(new System.IO.FileInfo(file.Path).Directory.FullName, ProposeLogFileName());
            }

            return path;
        }

        private string ProposeLogFileName()
        {
            DateTime now = DateTime.Now;
            // Dots stand in for colons because colons are not allowed in Windows file names; the
            // name takes the form MEA yyyy-MM-dd HH.mm.ss.csv in local time.
            string osSpecificCurrentDateTime = now.ToString("yyyy-MM-dd HH.mm.ss");
            return string.Format("MEA {0}.csv", osSpecificCurrentDateTime);
        }

        #endregion
        
        
    }
}
