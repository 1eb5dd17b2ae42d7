using System;

namespace Studio.Logger
{
    /// <summary>
    /// Class that holds studio event
    /// </summary>
    public class StudioEvent
    {
        #region Properties

        /// <summary>
        /// Address property
        /// </summary>
        public byte[] Address { get; set; }

        /// <summary>
        /// DCA Concentrator property
        /// </summary>
        public string Concentrator { get; private set; }

        /// <summary>
        /// Plant reference property
        /// </summary>
        public string PlantReference { get; private set; }

        /// <summary>
        /// System description property
        /// </summary>
        public string SystemDescription { get; private set; }

        /// <summary>
        /// Type of value in dataset field
        /// </summary>
        public string FormatText { get; private set; }

        /// <summary>
        /// ModelNumber property
        /// </summary>
        public string ModelNumber { get; set; }

        /// <summary>
        /// EventText property
        /// </summary>
        public string EventText { get; set; }

        /// <summary>
        /// Row property
        /// </summary>
        public Byte Row { get; set; }

        /// <summary>
        /// Column property
        /// </summary>
        public Byte Column { get; set; }

        /// <summary>
        /// CellValueDataType property
        /// </summary>
        public Byte CellValueDataType { get; set; }

        /// <summary>
        /// CellValue property
        /// </summary>
        public Byte[] CellValue { get; set; }

        /// <summary>
        /// Timestamp property
        /// </summary>
        public Byte[] Timestamp { get; set; }

        /// <summary>
        /// Time property
        /// </summary>
        public DateTime Time { get; private set; }

        #endregion Properties

        #region Construction and destruction

        /// <summary>
        /// Default constructor
        /// </summary>
        public StudioEvent() : this(new Byte[] { 0x68, 0x24, 0x26, 0x0f, 0x8f, 0x04, 0x0a },
            "MockModelNumber",
            "MockEventText",
            0xff, 0xff, 0xff,
            new Byte[] { })
        { }

        /// <summary>
        /// Simple constructor without data that will be saved as hex string and data type needed for converting
        /// </summary>
        /// <param name="timestamp">Event timestamp</param>
        /// <param name="modelNumber">Model number</param>
        /// <param name="eventText">Event text</param>
        /// <param name="row">Row index</param>
        /// <param name="column">Column index</param>
        public StudioEvent(Byte[] timestamp, string modelNumber, string eventText, Byte row, Byte column) :
            this(timestamp, modelNumber, eventText, row, column, 0xff, new Byte[] { })
        {
        }

        /// <summary>
        /// Full constructor
        /// </summary>
        /// <param name="timestamp">Event timestamp</param>
        /// <param name="modelNumber">Model number</param>
        /// <param name="eventText">Event text</param>
        /// <param name="row">Row index</param>
        /// <param name="column">Column index</param>
        /// <param name="cellValueDataType">Data type of cell value</param>
        /// <param name="cellValue">Cell value</param>
        public StudioEvent(Byte[] timestamp, string modelNumber, string eventText, Byte row, Byte column,
            Byte cellValueDataType, Byte[] cellValue)
        {
            // Timestamp must be set before GetDateFromTimestamp runs below. A wrong length makes
            // the constructor throw ArgumentException.
            Timestamp = timestamp;
            ModelNumber = modelNumber;
            EventText = eventText;
            Row = row;
            Column = column;
            CellValueDataType = cellValueDataType;
            CellValue = cellValue;

            // These fields are fixed for every event and count toward Size. For example,
            // PlantReference adds 1 + 14 bytes.
            Address = new Byte[] { 0x00 };
            Time = GetDateFromTimestamp();
            Concentrator = string.Empty;
            FormatText = string.Empty;
            PlantReference = "S1 Studio V3.5";
            SystemDescription = "S1 Studio event";
        }

        #endregion Construction and destruction

        #region Service methods

        /// <summary>
        /// Extracts datetime from timestamp
        /// </summary>
        /// <returns>Datetime of event</returns>
        private DateTime GetDateFromTimestamp()
        {
            if (Timestamp.Length != 7)
            {
                throw new ArgumentException("Timestamp should be 7 bytes long");
            }

            // The first two bytes are read little-endian as 0–65535 milliseconds. The value is
            // split by 1000, so 12345 becomes 12 and 345.
            UInt16 ms = (UInt16)BitConverter.ToInt16(Timestamp, 0);

            // Masks keep only the low bits of each byte. For example, 0xE5 & 0x1F = 5, and a year
            // byte 0x95 & 0x7F = 21 gives 2021.
            int second = Timestamp[2] & Convert.ToByte("00111111", 2);
            int minute = Timestamp[3] & Convert.ToByte("00011111", 2);
            int day = Timestamp[4] & Convert.ToByte("00011111", 2);
            int month = Timestamp[5] & Convert.ToByte("00001111", 2);
            int year = (Timestamp[6] & Convert.ToByte("01111111", 2)) + 2000;

            // DateTime throws ArgumentOutOfRangeException for out-of-range parts, for example a
            // month of 0 or milliseconds of 60000 or more.
            return new DateTime(year, month, day, minute, second, ms / 1000, ms % 1000);
        }

        /// <summary>
        /// Gets the size of the event
        /// </summary>
        [CLSCompliant(false)]
        public UInt32 Size
        {
            get
            {
                // Each variable field counts one length byte plus its content; the timestamp and
                // cell value also count their type byte. With a 7-byte timestamp, one-char model
                // and text, and empty value, the total is 58.
                UInt32 result = 0;

                // CmdID
                result += 1;

                // Attr
                result += 4;

                // DevID
                result += (UInt32)(2 + Timestamp.Length);

                // DevID Label
                result += 1;

                // Concentrator
                result += (UInt32)(1 + Concentrator.Length);

                // Address
                result += (UInt32)(1 + Address.Length);

                // Plant Reference
                result += (UInt32)(1 + PlantReference.Length);

                // System Description
                result += (UInt32)(1 + SystemDescription.Length);

                // Model Number
                result += (UInt32)(1 + ModelNumber.Length);

                // Row and column
                result += (UInt32)(1 + 1);

                // Event description
                result += (UInt32)(1 + EventText.Length);

                // Event data
                result += (UInt32)(2 + CellValue.Length);

                // Data format
                result += (UInt32)(1 + FormatText.Length);

                // Lengths are in chars, which match bytes because the strings are written as
                // ASCII.
                return result;
            }
        }

        #endregion Service methods
    }
}
