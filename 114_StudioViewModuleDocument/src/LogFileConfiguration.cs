/*
 * Holds the CSV logging options of a readout document and stores them inside the document file
 * itself, as six value lines between two marker lines. Read scans for the first marker and parses
 * the six lines after it in a fixed order. Write appends the same block to the end of the file, so
 * both methods must keep the same field order. The presenter reads the block when loading and
 * appends it after a successful save.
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
    /// <summary>
    /// Custom .NET time patterns that differ only in milliseconds: none, after a comma, after a
    /// period, or written directly after the seconds.
    /// </summary>
    public class TimeFormatsDef
    {
        public const string TimeFormat1 = "HH:mm:ss";
        public const string TimeFormat2 = "HH:mm:ss,fff";
        public const string TimeFormat3 = "HH:mm:ss.fff";
        public const string TimeFormat4 = "HH:mm:ssfff";
    }

    public class LogFileConfiguration
    {
        /// <summary>
        /// Marker line that opens and closes a stored settings block; Read needs only the opening
        /// one.
        /// </summary>
        private const string PROPERTIES_MARK = "-----";

        public TimeFormats TimeFormat { get; set; }

        public string LogFilePath { get; set; }

        public bool IsLogToMeasFolder { get; set; }

        public OutputFormat OutputFormat { get; set; }

        public OutputValue OutputValue { get; set; }

        /// <summary>
        /// Number of iterations a cyclic readout logs before LogFile stops it; 10 by default.
        /// </summary>
        public int ProtocolRows { get; set; }

        #region constructor

        /// <summary>
        /// IsLogToMeasFolder stays false, so a fresh configuration logs to LogFilePath, which is
        /// empty until it is set.
        /// </summary>
        public LogFileConfiguration()
        {
            LogFilePath = string.Empty;
            OutputFormat = OutputFormat.Lanscape;
            OutputValue = OutputValue.WithItsUnit;
            TimeFormat = TimeFormats.TimeFormat1;
            ProtocolRows = 10;
        }

        #endregion

        #region Public methods

        public bool Read(string path)
        {
            try
            {
                using (var fileReader = new StreamReader(path))
                {
                    // Stops at the first line equal to the marker; the six lines after it must be
                    // the path, format, value mode, time format, row count and measurement-folder
                    // flag.
                    while (fileReader.Peek() >= 0)
                    {
                        if (fileReader.ReadLine().Equals(PROPERTIES_MARK))
                        {
                            LogFilePath = fileReader.ReadLine();
                            OutputFormat = LogFileDetailsHelper.String2OutputFormat(fileReader.ReadLine());
                            OutputValue = LogFileDetailsHelper.String2OutputValue(fileReader.ReadLine());
                            TimeFormat = LogFileDetailsHelper.String2TimeFormats(fileReader.ReadLine());
                            ProtocolRows = LogFileDetailsHelper.String2Rows(fileReader.ReadLine());
                            IsLogToMeasFolder = LogFileDetailsHelper.String2LogToMeasFolder(fileReader.ReadLine());
                            fileReader.Close();
                            return true;
                        }
                    }
                }
            }
            catch (IOException)
            { }

            // False when the file has no marker or an IOException occurs, which includes a missing
            // file; any properties already assigned keep their values.
            return false;
        }

        public bool Write(string path)
        {
            try
            {
                // Opened in append mode, so the block follows whatever the wrapper has just
                // written to the file.
                var fileOutput = new StreamWriter(path, true);

                using (fileOutput)
                {
                    fileOutput.WriteLine(PROPERTIES_MARK);
                    fileOutput.WriteLine(LogFilePath);
                    fileOutput.WriteLine(LogFileDetailsHelper.OutputFormat2String(OutputFormat));
                    fileOutput.WriteLine(LogFileDetailsHelper.OutputValue2String(OutputValue));
                    fileOutput.WriteLine(LogFileDetailsHelper.TimeFormats2String(TimeFormat));
                    fileOutput.WriteLine(ProtocolRows.ToString());
                    // Written as True or False.
                    fileOutput.WriteLine(IsLogToMeasFolder.ToString());
                    fileOutput.WriteLine(PROPERTIES_MARK);
                    fileOutput.Close();
                }

                return true;
            }
            catch (IOException)
            { }

            return false;
        }

        #endregion
    }
}
