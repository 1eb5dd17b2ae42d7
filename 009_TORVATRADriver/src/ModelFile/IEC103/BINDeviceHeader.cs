/*
 * Holds the fields of an IEC 103 BIN device header, cut from fixed character positions of a char
 * array. A field stays null when the array is too short to reach it. DeviceType is normalized each
 * time it is read, and Clone copies the stored strings into a new header.
 */
using System;
using TORVATRA.Logger;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    [Serializable]    
    public class BINDeviceHeader
    {
        private string mDateTime;
        private string mDataRev;
        private string mClass1;
        private string mClass2;
        private string mAddress;
        private string mDeviceType;
        private string mBaseDMI;
        private string mProducer;

        public string DateTime
        {
            get { return mDateTime; }
            set { mDateTime = value; }
        }
        public string DataRev
        {
            get { return mDataRev; }
            set { mDataRev = value; }
        }
        public string Class1
        {
            get { return mClass1; }
            set { mClass1 = value; }
        }
        public string Class2
        {
            get { return mClass2; }
            set { mClass2 = value; }
        }
        public string Address
        {
            get { return mAddress; }
            set { mAddress = value; }
        }
        public string DeviceType
        {
            get {
                // Returns the trimmed type without any X, x or spaces, e.g. AB X12 becomes AB12.
                // Trim is called on the stored value, so the field must have been read by the
                // constructor or set first.
                var deviceType = mDeviceType.Trim();
                if (deviceType.Contains("X"))
                {
                    deviceType = deviceType.Replace("X", string.Empty);
                }
                if (deviceType.Contains("x"))
                {
                    deviceType = deviceType.Replace("x", string.Empty);
                }
                if (deviceType.Contains(" "))
                {
                    deviceType = deviceType.Replace(" ", string.Empty);
                }
                return deviceType; 
            }
            set { mDeviceType = value; }
        }
        public string BaseDMI
        {
            get { return mBaseDMI; }
            set { mBaseDMI = value; }
        }
        public string Producer
        {
            get { return mProducer; }
            set { mProducer = value; }
        }

        public BINDeviceHeader(char[] deviceHeader)
        {
            if (deviceHeader == null)
            {
                throw new ArgumentNullException("deviceHeader");
            }

            // Each field is read only when the array is longer than that field's end offset, and
            // is trimmed; characters between fields are skipped. A 50-character array, for
            // example, sets DataRev, Class1 and Class2 but leaves Address and every later field
            // null.
            if (deviceHeader.Length > 18)
                mDataRev = new string(deviceHeader, 12, 6).Trim();
            if (deviceHeader.Length > 34)
                mClass1 = new string(deviceHeader, 30, 4).Trim();
                        if (deviceHeader.Length > 39)
                mClass2 = new string(deviceHeader, 35, 4).Trim();
                        if (deviceHeader.Length > 50)
                mAddress = new string(deviceHeader, 47, 3).Trim();
                        // DateTime spans 18 characters from offset 60 and is kept as text, not
                        // parsed.
                        if (deviceHeader.Length > 78)
                mDateTime = new string(deviceHeader, 60, 18).Trim();
                        if (deviceHeader.Length > 86)
                mDeviceType = new string(deviceHeader, 80, 6).Trim();
                        if (deviceHeader.Length > 90)
                mBaseDMI = new string(deviceHeader, 87, 3).Trim();
                        if (deviceHeader.Length > 99)
                mProducer = new string(deviceHeader, 91, 8).Trim();
        }

        /// <summary>
        /// Leaves every field null; Clone starts from this constructor.
        /// </summary>
        public BINDeviceHeader()
        {
        }

        /// <summary>
        /// deep copy method
        /// </summary>
        public BINDeviceHeader Clone()
        {
            return new BINDeviceHeader()
            {
                mDateTime = mDateTime,
                mDataRev = mDataRev,
                mClass1 = mClass1,
                mClass2 = mClass2,
                mAddress = mAddress,
                mDeviceType = mDeviceType,
                mBaseDMI = mBaseDMI,
                mProducer = mProducer
            };
        }

    }
}
