/*
 * Backs a selection-table setting whose value is the selected index currIndex in the cached
 * dpSelectionTab structure, shown and parsed as a decimal integer. CanBeValueChanged tests a
 * candidate index against the file DLL's blocked-record check before it is accepted. SetValue
 * stores an index and writes the structure back.
 */
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.File.Iec103.TypedSettings.Details;
using IEC103DotNetDriver.Module;
using Studio.Data.Driver;
using System;
using System.Collections.ObjectModel;
using Studio.Data.Model.Settings;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpSelectionTabSetting : AIec103Setting
    {
        private Iec103DpSelectionTabDetails mIec103SettingDetails;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_DPSelectionTab;
            }
        }

        public override string Value
        {
            get
            {
                // Without a cached structure the value reads as "0".
                var result = "0";
                var valueStruct = ValueStructCache;
                if (valueStruct != null && valueStruct.dpSelectionTab != null)
                {                    
                    result = String.Format("{0}", valueStruct.dpSelectionTab.currIndex);
                }
                return result;
            }
        }

        public override string DefaultValue
        {
            get
            {
                // The default comes from the DLL as text, not from the cached structure.
                return AIec103DotNetFileDll.Iec103GetDefaultSettingsValueStr(SettingId);
            }
        }

        public override string ValueRaw
        {
            get
            {
                // ValueRaw is the same index text as Value.
                return Value;
            }
        }

        public override ReadOnlyCollection<string> IndexStrings
        {
            get
            {    
                return mIec103SettingDetails.LazyIndexStrings;
            }
        }

        public override bool CapeExportable => true;

        public override string CapeType => "B0";

        public SettingType ImportExportType
        {
            get
            {
                SettingType ret = SettingType.NoImportType;
                // Table events import and export as structured events; everything else as
                // structured strings.
                if (AIec103DotNetFileDll.Iec103IsSettingTableEvent(SettingId))
                {
                    ret = SettingType.StructuredEvent;
                }
                else
                {
                    ret = SettingType.StructuredString;
                }
                return ret;
            }
        }

        public Iec103DpSelectionTabSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            mIec103SettingDetails = new Iec103DpSelectionTabDetails(SettingId);
            ResetInitialValue();
        }

        protected override void SetValue(String newValue)
        {
            if (!IsValidParam(newValue))
            {
                return;
            }
            var indx = -1;
            // A non-integer string leaves currIndex as it was, but the structure is still written
            // back.
            if (Int32.TryParse(newValue, out indx))
            {
                ValueStructCache.dpSelectionTab.currIndex = indx;
            }
            WriteValueStructure();
        }

        public override bool CanBeValueChanged(string newValue)
        {
            var currentIndex = ValueStructCache.dpSelectionTab.currIndex;
            var parsedValue = -1;
            if (IsValidParam(newValue) && Int32.TryParse(newValue, out parsedValue))
            {
                // The candidate is placed in the cache first because the blocked-record check
                // reads the whole cached structure.
                ValueStructCache.dpSelectionTab.currIndex = parsedValue;
            }
            else
            {
                return false;
            }

            // BlockedCellNumber keeps the DLL's answer for callers. With current index 2 and
            // candidate "5", an answer of 3 restores currIndex to 2 and returns false. An answer
            // of -1 leaves 5 in the cache, unwritten, and returns true.
            this.BlockedCellNumber = AIec103DotNetFileDll.Iec103GetBlockedRecord(this.SettingId, ValueStructCache);
            //res == -1 -> GOOD
            var bRet = this.BlockedCellNumber == -1;
            //restore old value
            if(!bRet)
            {
                ValueStructCache.dpSelectionTab.currIndex = currentIndex;
            }
            return bRet;
        }
    }
}
