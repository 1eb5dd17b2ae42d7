/*
 * Backs an analog setting with the cached dpAnalog structure. Limits, step, unit and the blocked
 * flag are read from it, and SetValue and the ValueBlocked setter change it and write it back with
 * WriteValueStructure. Limits are formatted with the precision the file DLL reports for the
 * setting. The blocked flag is tracked separately from the value, so Modified reports a change
 * when either differs from what ResetInitialValue last recorded.
 */
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper.File;
using System;
using System.Globalization;
using Studio.Data.Model.Settings;
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.Module;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpAnalogSetting : AIec103Setting
    {
        private bool m_InitialBlocked;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Analog;
            }
        }

        public override bool CanBlock
        {
            get
            {
                // Blocking is offered only when canBlock is exactly IEC103LIB_YES.
                return (Iec103Bool_t.IEC103LIB_YES == ValueStructCache.dpAnalog.canBlock);
            }
        }

        public override string MaxValue
        {
            get
            {
                // The precision becomes a fixed-point format string: precision 2 gives "{0:F2}",
                // which shows a dMax of 10 as "10.00".
                var format = String.Format("{{0:F{0}}}", AIec103DotNetFileDll.Iec103GetSettingPrecision(SettingId));
                return string.Format(format, ValueStructCache.dpAnalog.dMax);
            }
        }

        public override string MinValue
        {
            get
            {
                var format = String.Format("{{0:F{0}}}", AIec103DotNetFileDll.Iec103GetSettingPrecision(SettingId));
                return string.Format(format, ValueStructCache.dpAnalog.dMin);
            }
        }

        public override string StepSize
        {
            get
            {
                // The step is dInc's default ToString, unlike the limits, which use the setting's
                // precision.
                return ValueStructCache.dpAnalog.dInc.ToString();
            }
        }

        public override string Unit
        {
            get
            {
                return NativeMethods.TrimEndNullChar(ValueStructCache.dpAnalog.unit);
            }
        }

        public override bool IsUnitSymbol
        {
            get
            {
                var unit = Unit.Trim();
                for (int i = 0, len = unit.Length; i < len; ++i)
                {                    
                    // Any character above the ASCII range marks the unit as a symbol rather than
                    // plain text.
                    if (unit[i] > 127)
                    {
                        return true;
                    }
                }                
                return false;
            }            
        }

        public override bool CapeExportable => true;

        public override string CapeType
        {
            get
            {
                String capeType = null;                
                var tmpVal = Value;                
                // The displayed value decides the type: text with a '.' or ',' gives "A0".
                // Otherwise the MPA type picks "01", "02" or "04", and any other type leaves the
                // result null.
                if (tmpVal.Contains(".") || tmpVal.Contains(",")) // is float??
                {
                    capeType = "A0";
                }
                else
                {
                    switch (AIec103DotNetFileDll.Iec103GetSettingMPAType(SettingId))
                    {
                        case Iec103MPAType_t.Iec103MPAType_UInt16:
                            capeType = "01";
                            break;
                        case Iec103MPAType_t.Iec103MPAType_Int16:
                            capeType = "02";
                            break;
                        case Iec103MPAType_t.Iec103MPAType_UInt32:
                            capeType = "04";
                            break;
                        default:
                            break;
                    }
                }                
                return capeType;
            }
        }

        public override bool ValueBlocked
        {
            get
            {
                return NativeToBool(ValueStructCache.dpAnalog.blocked);
            }
            set
            {                
                ValueStructCache.dpAnalog.blocked = BoolToNative(value);
                WriteValueStructure();
                // The flag counts as modified only while it differs from the recorded initial
                // state; setting it back clears m_bModified again.
                m_bModified = !(value == m_InitialBlocked);
            }
        }

        public override bool Modified
        {
            get
            {
                // Checked before the base comparison so that a changed blocked flag alone marks
                // the setting modified.
                if (ValueBlocked != m_InitialBlocked)
                {
                    return true;
                }
                return base.Modified;
            }
        }

        public SettingType ImportExportType
        {
            get
            {
                // Analogue events take precedence over the precision check. Otherwise a precision
                // of 0 means integer, and anything else, including a missing structure, means
                // float.
                var ret = SettingType.NoImportType;
                if(AIec103DotNetFileDll.Iec103IsSettingAnalogueEvent(SettingId))
                {
                    ret = SettingType.Analog;
                }
                else if (ValueStructCache != null && ValueStructCache.dpAnalog != null && ValueStructCache.dpAnalog.prec == 0)
                {
                    ret = SettingType.Integer;
                }
                else
                {
                    ret = SettingType.Float;
                }
                return ret;
            }
        }

        public String PreviousValue
        {
            get;
            set;
        }
        
        /// <summary>
        /// analog param
        /// </summary>
        /// <param name="settingId"></param>
        public Iec103DpAnalogSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            ResetInitialValue();
            // Must follow ResetInitialValue so that PreviousValue starts as the freshly recorded
            // initial value.
            PreviousValue = InitialValue;
        }

        protected override void SetValue(String newValue)
        {
            if (!IsValidParam(newValue))
            {
                return;
            }
            var valueStruct = ValueStructCache.dpAnalog;
            var unit = new String(valueStruct.unit);
            // Without a unit the whole input is parsed; with one, every occurrence of the unit
            // text is removed from the input first.
            if (String.IsNullOrEmpty(unit))
            {        
                unit = newValue;
            }
            else
            {
                unit = newValue.Replace(unit, String.Empty);
            }
            // Invariant culture, with a comma read as the decimal point as the value dialog reads
            // it; a value that doesn't parse leaves the setting as it was.
            double dValue;
            // For example "12,5" becomes "12.5" and parses to 12.5, while "1,000" becomes 1.0
            // rather than one thousand.
            if (!double.TryParse(unit.Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out dValue))
            {
                return;
            }
            valueStruct.dValue = dValue;
            WriteValueStructure();
        }

        private bool NativeToBool(Iec103Bool_t value)
        {
            //disabled only if value is set to IEC103LIB_NO
            if( Iec103Bool_t.IEC103LIB_NO == value )
            {
                return false;
            }
            return true;
        }

        private Iec103Bool_t BoolToNative(bool value)
        {
            if( false == value )
            {
                return Iec103Bool_t.IEC103LIB_NO;
            }
            return Iec103Bool_t.IEC103LIB_YES;
        }

        /// <summary>
        /// resets initial value of setting
        /// to be called after the setting has been set to the target
        /// </summary>
        public override void ResetInitialValue()
        {            
            base.ResetInitialValue();
            // Captured alongside the base snapshot so that Modified compares the blocked flag
            // against the same point in time.
            m_InitialBlocked = ValueBlocked;
        }
    }
}
