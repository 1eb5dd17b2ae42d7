/*
 * Creates the typed setting object for a setting id. It asks the native library for the value type
 * and picks the matching class, and each class takes only the id. Types with no case give null.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Utils
{
    using IEC103DotNetDriver.Bridge;
    using Studio.Data.Driver.IEC103DllWrapper.File;

    public class Iec103SettingsFactory
    {
        public Iec103SettingsFactory()
        {
        }

        /// <summary>
        /// Returns null when the native type matches no case, so callers must check the result.
        /// </summary>
        public AIec103Setting CreateSingleSetting(Iec103SettingIdByDotNet settingId)
        {
            AIec103Setting aIec103Setting = null;
            // The type is queried from the native library on every call; nothing is cached.
            switch (AIec103DotNetFileDll.Iec103GetSettingType(settingId))
            {
                case Iec103Value_t.IEC103_VALUE_TYPE_MP_DATE:
                    aIec103Setting = new Iec103MpDateSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_MP_TIME:
                    aIec103Setting = new Iec103MpTimeSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_MP_IP_ADDR:
                    aIec103Setting = new Iec103MpIpAddrSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_ANALOG:
                    aIec103Setting = new Iec103DpAnalogSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_SELECTION_TAB:
                    aIec103Setting = new Iec103DpSelectionTabSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_CONFIG_TAB:
                    aIec103Setting = new Iec103DpConfigTabSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_LOGIC:
                    aIec103Setting = new Iec103DpLogicSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_LOGIC_ORED:
                    aIec103Setting = new Iec103DpLogicOredSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_LOGIC_DNP:
                    aIec103Setting = new Iec103DpLogicDnpSetting(settingId);
                    break;
                // The native reset type is built as Iec103DpResetSetting.
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_RESET:
                    aIec103Setting = new Iec103DpResetSetting(settingId);
                    break;
                case Iec103Value_t.IEC103_VALUE_TYPE_MP_BIT_STREAM:
                    aIec103Setting = new Iec103BitStreamSetting(settingId);
                    break;
                // The text-setting type is built as Iec103DpTextSetting.
                case Iec103Value_t.IEC103_VALUE_TYPE_DP_TEXT_SETTING:
                    aIec103Setting = new Iec103DpTextSetting(settingId);
                    break;
            }
            // Still null here if no case matched.
            return aIec103Setting;
        }
    }
}
