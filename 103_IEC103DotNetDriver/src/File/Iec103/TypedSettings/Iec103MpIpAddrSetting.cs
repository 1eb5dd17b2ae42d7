/*
 * Backs an IP address setting. Limits and step come as text from the file DLL, and SetValue parses
 * dotted text into the four byte fields of the cached mpIPAddr structure.
 */
using Studio.Data.Driver;
using System;
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.Module;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103MpIpAddrSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Ipaddr;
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

        public Iec103MpIpAddrSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            ResetInitialValue();
        }

        protected override void SetValue(String newValue)
        {
            if (!IsValidParam(newValue))
            {
                return;
            }
            var valueStruct = ValueStructCache.mpIPAddr;
            var ip = newValue.Trim();
            var idx1 = 0;
            var idx2 = 0;
            var offset = 0;

            for (idx1 = 0, idx2 = 0; (idx1 < ip.Length) && (idx2 < 4);
                 idx1 = offset, idx2++)
            {
                // Each pass takes the text up to the next '.' or the end, converts it, and steps
                // offset past the dot. So "1.2.3.4.5" fills the four fields with 1 to 4 and
                // ignores the rest.
                offset = ip.IndexOf(".", idx1);
                if (offset == -1)
                {
                    offset = ip.Length;
                }
                var newStr = ip.Substring(idx1, offset - idx1);
                // A part that is empty or not a number from 0 to 255 makes Convert.ToByte throw
                // before the structure is written back. Fewer than four parts leave the remaining
                // fields unchanged.
                valueStruct.fields[idx2] = Convert.ToByte(newStr);
                offset++;
            }
            WriteValueStructure();
        }        
    }
}
