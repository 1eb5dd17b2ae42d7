/*
 * A button-type setting that adds no value handling of its own beyond recording its initial value
 * on construction.
 */
using IEC103DotNetDriver.Bridge;
using Studio.Data.Driver;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpResetSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Button;
            }
        }

        public Iec103DpResetSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            ResetInitialValue();
        }
    }
}
