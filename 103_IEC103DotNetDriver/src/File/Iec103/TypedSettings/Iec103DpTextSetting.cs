/*
 * Backs a text setting stored as a fixed 255-character buffer in the cached dpText structure;
 * SetValue fits the input to that size and writes the structure back.
 */
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.Module;
using Studio.Data.Driver;
using System;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpTextSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_String;
            }
        }

        public override string MaxValue
        {
            get
            {
                // The maximum is a fixed "20", regardless of the buffer size.
                return "20";
            }
        }

        public override bool CapeExportable => true;

        public override string CapeType => "80";

        /// <summary>
        /// string param
        /// </summary>
        /// <param name="settingId"></param>
        public Iec103DpTextSetting(Iec103SettingIdByDotNet settingId)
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
            char[] stringBuffer = null;
            // Inputs of up to 255 characters are padded with '\0', so "ABC" becomes ABC plus 252
            // nulls; longer inputs are cut to their first 255 characters.
            if (newValue.Length < 256)
            {
                //make buffer size to be equal 255
                stringBuffer = newValue.PadRight(255, '\0').ToCharArray();
            }
            else
            {                
                stringBuffer = newValue.Substring(0, 255).ToCharArray();
            }
            // Exactly 255 characters are copied, matching the buffer built above.
            NativeMethods.memcpy(ValueStructCache.dpText.text, stringBuffer, 255);
            WriteValueStructure();
        }
    }
}
