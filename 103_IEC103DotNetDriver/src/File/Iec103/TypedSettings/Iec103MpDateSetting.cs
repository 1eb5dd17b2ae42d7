/*
 * Date setting backed by the native file library. The value, the range, the step and the unit are
 * read from the library on every property access. A new value is parsed into day, month and year
 * and written back through the value structure.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.Utils;
    using Studio.Data.Driver;
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System;

    public class Iec103MpDateSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.SETTING_TYPE_MP_DATE;
            }
        }

        /// <summary>
        /// The native value is converted with ToString on every read; nothing is cached here.
        /// </summary>
        public override string ValueRaw
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingValue(SettingId).ToString();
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
                return AIec103DotNetFileDll.Iec103GetUnitValue(SettingId);
            }
        }

        public Iec103MpDateSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            // ResetInitialValue runs in the constructor, after the base has stored the setting id.
            this.ResetInitialValue();
        }

        /// <summary>
        /// Values that fail IsValidParam are ignored without error. Otherwise the day, month and
        /// year of the parsed date are set on mpDate from ValueStructCache, and then
        /// WriteValueStructure is called. No time-of-day fields are touched.
        /// </summary>
        protected override void SetValue(string val)
        {
            if (!this.IsValidParam(val))
                return;
            var newValue_t = Iec103Utilities.Iec103StringDateToDotNETDataTime(val);
            var cacheValue = this.ValueStructCache.mpDate;
            cacheValue.day = newValue_t.Day;
            cacheValue.month = newValue_t.Month;
            cacheValue.year = newValue_t.Year;
            this.WriteValueStructure();
        }
    }
}
