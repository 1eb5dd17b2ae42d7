/*
 * Splits decoded device header text into trimmed fields at fixed column positions. A field is
 * filled only when the array is longer than the end of its column, so a short header leaves the
 * later fields null. DeviceType is normalised each time it is read, and Clone copies the stored
 * raw values.
 */
using System;
using System.Linq;

namespace TORVATRA.Driver.ModelFile.IEC103
{
    [Serializable]
    public class IEC103DeviceHeader
    {
        #region private fields

        string mDateTime;
        string mDataRev;
        string mClass1;
        string mClass2;
        string mAddress;
        string mDeviceType;
        string mBaseDMI;
        string mProducer;

        #endregion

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
            // Trims the value, then drops every X, x and space; for example, a stored " AB X1"
            // yields "AB1". If the stored value is null, because the header was 86 chars or fewer,
            // Trim throws a NullReferenceException.
            get
            {
                string modelNumber = mDeviceType.Trim();
                if (modelNumber.Contains("X"))
                {
                    modelNumber = modelNumber.Replace("X", string.Empty);
                }

                if (modelNumber.Contains("x"))
                {
                    modelNumber = modelNumber.Replace("x", string.Empty);
                }
                
                if (modelNumber.Contains(" "))
                {
                    modelNumber = modelNumber.Replace(" ", string.Empty);
                }

                return modelNumber;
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

        #region ctor
        /// <summary>
        /// Columns are given as zero-based start and length: DataRev 12+6, Class1 30+4, Class2
        /// 35+4, Address 47+3, DateTime 60+18, DeviceType 80+6, BaseDMI 87+3 and Producer 91+8.
        /// Each guard is strict, so DataRev needs at least 19 chars, which ReadHeader produces from
        /// a length byte of 18 plus its terminator. A null array throws ArgumentNullException.
        /// </summary>
        public IEC103DeviceHeader(char[] deviceHeader)
        {
            if (deviceHeader == null)
            {
                throw new ArgumentNullException("deviceHeader");
            }

            if (deviceHeader.Length > 18)
            {
                mDataRev = new string(deviceHeader, 12, 6).Trim();
            }
            if (deviceHeader.Length > 34)
            {
                mClass1 = new string(deviceHeader, 30, 4).Trim();
            }
            if (deviceHeader.Length > 39)
            {
                mClass2 = new string(deviceHeader, 35, 4).Trim();
            }
            if (deviceHeader.Length > 50)
            {
                mAddress = new string(deviceHeader, 47, 3).Trim();
            }
            if (deviceHeader.Length > 78)
            {
                mDateTime = new string(deviceHeader, 60, 18).Trim();
            }
            if (deviceHeader.Length > 86)
            {
                mDeviceType = new string(deviceHeader, 80, 6).Trim();
            }
            if (deviceHeader.Length > 90)
            {
                mBaseDMI = new string(deviceHeader, 87, 3).Trim();
            }
            if (deviceHeader.Length > 99)
            {
                mProducer = new string(deviceHeader, 91, 8).Trim();
            }
        }

        /// <summary>
        /// Leaves every field null; Clone starts from this.
        /// </summary>
        public IEC103DeviceHeader()
        {
        }
        #endregion

        #region Clone
        /// <summary>
        /// Copies the raw mDeviceType, so the copy's DeviceType getter applies the same
        /// normalisation again.
        /// </summary>
        public IEC103DeviceHeader Clone()
        {
            var newHeader = new IEC103DeviceHeader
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

            return newHeader;
        }
        #endregion
    }
}
