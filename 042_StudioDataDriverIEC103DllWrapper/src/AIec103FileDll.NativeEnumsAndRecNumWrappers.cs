using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.IEC103DllWrapper
{
    // The rest of AIec103FileDll: the native enums its imports pass and return, and the forwarders
    // that address a setting of a file by its record number.
    public partial class AIec103FileDll
    {
        /// <summary>
        /// Native Iec103Bool_t, passed by Iec103WriteOnlineModel(C): false is 0, true is 1.
        /// </summary>
        public struct Iec103Bool_t
        {
            public enum Iec103Bool_tEnum
            {
                Iec103False,
                Iec103True
            }
        }

        /// <summary>
        /// Native Iec103MPAType_t; the values follow the native enum in declared order.
        /// </summary>
        public struct Iec103MPAType_t
        {
            public enum Iec103MPAType_tEnum
            {
                Iec103MPAType_Undef,
                Iec103MPAType_UInt16,
                Iec103MPAType_Int16,
                Iec103MPAType_UInt32,
                Iec103MPAType_Config,
                Iec103MPAType_Logic,
                Iec103MPAType_MausN,
                Iec103MPAType_DNP,
                Iec103MPAType_Text
            }
        }
    
        /// <summary>
        /// Selects the setting with the record number for the next selected-settings transfer.
        /// </summary>
        public static unsafe int Iec103SetSelectedSettingWrap(int fileId, int recNum)
        {
            Iec103SettingId* settingId = null;
            int ret = Iec103GetSettingIdByRecNum(fileId, recNum, &settingId);
            if (ret < 0)
                return ret;
            return Iec103SetSelectedSetting(fileId, settingId);
        }

        /// <summary>
        /// The value of the setting with the record number; null when it cannot be read.
        /// </summary>
        public static unsafe Iec103SettingValueStruct Iec103GetSettingValueStructWrap(int fileId, int recNum)
        {
            Iec103SettingId* settingId = null;
            if (Iec103GetSettingIdByRecNum(fileId, recNum, &settingId) < 0)
                return null;
            Iec103SettingValueStruct* valueSink = null;
            if (Iec103GetSettingValueStruct(settingId, &valueSink) < 0 || valueSink == null)
                return null;
            Iec103SettingValueStruct value = *valueSink;
            Iec103FreeSettingValueStruct(valueSink);
            return value;
        }

        /// <summary>
        /// Sets the value of the setting with the record number.
        /// </summary>
        public static unsafe int Iec103SetSettingValueStructWrap(int fileId, int recNum, Iec103SettingValueStruct value, bool forceSet)
        {
            Iec103SettingId* settingId = null;
            int ret = Iec103GetSettingIdByRecNum(fileId, recNum, &settingId);
            if (ret < 0)
                return ret;
            return Iec103SetSettingValueStruct(settingId, &value, forceSet);
        }
    }
}
