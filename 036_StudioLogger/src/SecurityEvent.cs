using System;
using System.Text;

namespace Studio.Logger
{
	/// <summary>
	/// Security event model
	/// </summary>
	public class SecurityEvent
	{
        /// <summary>
        /// All fields are plain strings. EventFileAppender trims ModelType and SerialNumber and
        /// throws if either is null.
        /// </summary>
        private string mModelType;
        /// <summary>
        /// Type of device
        /// </summary>
        public string ModelType
        {
            get { return mModelType; }
            set { mModelType = value; }
        }

        private string mSerialNumber;
        /// <summary>
        /// Serial number of device
        /// </summary>
        public string SerialNumber
        {
            get { return mSerialNumber; }
            set { mSerialNumber = value; }
        }

        private string mModelNumber;
        /// <summary>
        /// Version of FennoZa
        /// </summary>
        public string ModelNumber
        {
            get { return mModelNumber; }
            set { mModelNumber = value; }
        }
        
        private string mText;
        /// <summary>
        /// Text of event
        /// </summary>
        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }

        private int mValueType;
        /// <summary>
        /// Type of value parameter
        /// </summary>
        public int ValueType
        {
            get { return mValueType; }
            set { mValueType = value; }
        }

        /// <summary>
        /// Value is written one byte per char, so only chars up to U+00FF keep their value; higher
        /// chars lose their high byte.
        /// </summary>
        private string mValue;
        /// <summary>
        /// Value parameter
        /// </summary>
        public string Value
        {
            get { return mValue; }
            set { mValue = value; }
        }

        private int mTimestampType;
        /// <summary>
        /// Timestamp type
        /// </summary>
        public int TimestampType
        {
            get { return mTimestampType; }
            set { mTimestampType = value; }
        }

        /// <summary>
        /// The timestamp string must have exactly 7 chars, each standing for one raw byte; any
        /// other length throws when StudioEvent is built.
        /// </summary>
        private string mTimestamp;
        /// <summary>
        /// Timestamp
        /// </summary>
        public string Timestamp
        {
            get { return mTimestamp; }
            set { mTimestamp = value; }
        }

        private int mRow;
        /// <summary>
        /// Row index of the extended table corresponding to event
        /// </summary>
        public int Row
        {
            get { return mRow; }
            set { mRow = value; }
        }

        /// <summary>
        /// Row and Column are stored as int but narrowed to one byte each when written to the event
        /// file.
        /// </summary>
        private int mColumn;
        /// <summary>
        /// Column index of the extended table corresponding to event
        /// </summary>
        public int Column
        {
            get { return mColumn; }
            set { mColumn = value; }
        }

        /// <summary>
        /// The path starts empty and is set by AsyncLogger.Log just before queuing, so events built
        /// elsewhere have no folder.
        /// </summary>
        private string pathToLogfile = string.Empty;
        /// <summary>
        /// Gets or sets the path to log file.
        /// </summary>
        /// <value>The path to log file.</value>
        public string PathToLogfile
        {
            get { return pathToLogfile; }
            set { pathToLogfile = value; }
        }

        /// <summary>
        /// Event presentation in human readable format
        /// </summary>
        /// <returns>String with formatted event</returns>
        public override string ToString()
        {
            StringBuilder s = new StringBuilder();

            s.AppendLine("Security event");
            // Column is printed before row, each as two hex digits; column 10 and row 2 give
            // "0A.02".
            s.AppendLine(string.Format("Security event menu cell ref       : {0:X02}.{1:X02}", mColumn, mRow));
            s.AppendLine(string.Format("Security event text                : {0}", mText));
            s.AppendLine(string.Format("Security event timestamp type      : 0x{0:X02}", mTimestampType));
            s.AppendLine(string.Format("Security event timestamp data      : {0}", mTimestamp));
            s.AppendLine(string.Format("Security event value type          : 0x{0:X02}", mValueType));
            s.AppendLine(string.Format("Security event value data          : {0}", mValue));

            return s.ToString();
        }
    }
}
