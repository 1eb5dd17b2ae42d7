/*
 * Backs a time-of-day setting. Limits, step and unit are read as text from the file DLL, and
 * SetValue converts the input into hour and minute in the cached mpTime structure.
 */
using IEC103DotNetDriver.Utils;
using Studio.Data.Driver;
using System;
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.Module;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103MpTimeSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Tod;
            }
        }

        public override string ValueRaw
        {
            get
            {            
                // ValueRaw asks the DLL for a fresh value structure on each read instead of using
                // the cached one.
                var valueStruct = AIec103DotNetFileDll.Iec103GetSettingValue(SettingId);
                return valueStruct.ToString();
            }
        }

        public override string MaxValue
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingsMaxValue(SettingId);
            }
        }

        public override string MinValue
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingsMinValue(SettingId);
            }
        }

        public override string StepSize
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingsStepSizeValue(SettingId);
            }
        }

        public override string Unit
        {
            get
            {
                // The unit text comes from the DLL, not from the value structure.
                return AIec103DotNetFileDll.Iec103GetUnitValue(SettingId);
            }
        }

        public Iec103MpTimeSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            ResetInitialValue();
        }

        protected override void SetValue(String newValue)
        {
            // Input rejected by IsValidParam leaves the cached time untouched.
            if (!IsValidParam(newValue))
            {
                return;
            }
            // The text is converted through Iec103Utilities into a DateTime, and only its Hour and
            // Minute are copied, so seconds and any date part are not stored.
            var newTime = Iec103Utilities.Iec103StringTimeToDotNETDataTime(newValue);                         
            var valueStruct = ValueStructCache.mpTime;
            valueStruct.hour = newTime.Hour;
            valueStruct.minute = newTime.Minute;
            WriteValueStructure();
        }
    }
}
