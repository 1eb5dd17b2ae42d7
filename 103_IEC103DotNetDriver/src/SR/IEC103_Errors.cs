/*
 * Collects the driver's integer result codes, with zero for success and negative values for
 * failures.
 */
namespace IEC103DotNetDriver.SR
{
    internal class IEC103_Errors
    {
        public static int IEC103_OK = 0;
        public static int IEC103_ERR_NOT_INITIALIZED = -1;
        public static int IEC103_ERR_INVALID_FILE_ID = -2;
        public static int IEC103_ERR_INVALID_PARAMETER = -3;
        public static int IEC103_ERR_INVALID_GROUP_ID = -4;
        public static int IEC103_ERR_INVALID_SETTING_IDX = -5;
        public static int IEC103_ERR_INVALID_COORDINATES = -6;
        public static int IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE = -7;
        public static int IEC103_ERR_NO_DATA = -8;
        public static int IEC103_ERR_NOT_AVAILABLE = -9;
        public static int IEC103_ERR_BTC_CHECK_FAILED = -10;
        public static int IEC103_ERR_INVALID_FILE = -11;
        public static int IEC103_ERR_DEVICE_MISMATCH = -12;
        public static int IEC103_ERR_NO_CONNECTION = -13;
        public static int IEC103_ERR_CELL_IN_USE = -14;
        /// <summary>
        /// These three codes are const and so can serve as switch case labels; the others are
        /// static fields that can be reassigned at run time.
        /// </summary>
        public const int IEC103_ERR_OPEN_FILE = -15;
        public const int IEC103_ERR_NO_MEM_AVAILABLE = -16;
        public const int IEC103_ERR_CHECKSUM_ERROR = -17;
        /// <summary>
        /// This code sits outside the consecutive run from -1 to -17, and the two DM codes below
        /// form their own group starting at -200.
        /// </summary>
        public static int IEC103_ERR_OTHER_ERROR = -100;
        public static int IEC103_ERR_DM_WRONG_LANGUAGE = -200;
        public static int IEC103_ERR_DM_DOES_NOT_EXIST = -201;
    }
}
