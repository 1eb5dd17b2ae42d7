/*
 * Backs a logic setting of up to termMaxCnt terms, each pairing an index with a DNP class, stored
 * in the cached dpLogicDnp structure. The constructor copies the terms into m_LogicValue as
 * three-int arrays, SetValueByStructure rewrites both the structure and that list from a
 * LogicItemList, and ResetInitialValue snapshots the list. Readable term lists and possible items
 * come from a details object, which RefreshValueStructure re-feeds with the new structure.
 */
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.File.Iec103.TypedSettings.Details;
using IEC103DotNetDriver.Module;
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper.File;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpLogicDnpSetting : AIec103Setting
    {
        private Iec103DpLogicDnpDetails mIec103SettingDetails;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Vbs;
            }
        }

        public override string MaxValue
        {
            get
            {
                // The term capacity serves as the maximum.
                return ValueStructCache.dpLogicDnp.termMaxCnt.ToString();
            }
        }

        public override ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                return mIec103SettingDetails.LazyIndexStrings;
            }
        }

        public Iec103DpLogicDnpSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            var valueStruct = ValueStructCache.dpLogicDnp;
            // The details are built from the same structure the terms below are read from.
            mIec103SettingDetails = new Iec103DpLogicDnpDetails(SettingId, valueStruct);
            
            m_LogicValue = new List<int[]>();

            for (int t = 0; t < valueStruct.termCnt; t++)
            {
                // Each entry holds the term's index, 0 in the middle slot, and the native class
                // code in the third slot.
                m_LogicValue.Add(new int[] { valueStruct.termTab[t].index, 0, (int)valueStruct.termTab[t].oper });
            }

            ResetInitialValue();
        }

        public override int RefreshValueStructure()
        {
            //value structure could be different in each target
            var ret = base.RefreshValueStructure();
            if (ret == 0 && mIec103SettingDetails != null)
            {                
                mIec103SettingDetails.Refresh(ValueStructCache.dpLogicDnp);
            }
            return ret;
        }

        protected override LogicItemList GetValueByStructure()
        {            
            // Returns the details object's lazily built item list rather than building one from
            // m_LogicValue.
            return mIec103SettingDetails.LazyVbsLogicItemList;
        }

        protected override bool SetValueByStructure(LogicItemList list)
        {
            // An invalid list returns false before anything in the structure or m_LogicValue
            // changes.
            if (!IsValidParam(list))
            {
                return false;
            }
            var valueStruct = ValueStructCache.dpLogicDnp;            
            // The term count is clamped to the capacity, so termMaxCnt 8 with 10 items keeps only
            // the first 8. Slots past the new count are left as they were.
            valueStruct.termCnt = valueStruct.termMaxCnt < list.Count ? valueStruct.termMaxCnt : list.Count;
            
            m_LogicValue = new List<int[]>();                                    
            
            for (int i = 0; i < valueStruct.termCnt; ++i)
            {
                valueStruct.termTab[i].index = list[i].Idx;
                valueStruct.termTab[i].oper = LogicClassToNative(list[i].LClass);                
                // Entries built here carry the item's operator in the middle slot and its class in
                // the third.
                m_LogicValue.Add(new int[] { list[i].Idx, (int)list[i].Operator, (int)list[i].LClass });
            }            
            
            WriteValueStructure();
            return true;
        }

        public override LogicItemList IndexStrings_AsPossibleLogicItems()
        {
            return mIec103SettingDetails.LazyLogicItemList;
        }

        public override Int32 PossibleValuesCount()
        {
            return AIec103DotNetFileDll.Iec103GetSettingPossibleValuesCount(SettingId.model, (int)SettingId.recNum);
        }

        private DPLogicDNPOper LogicClassToNative(LogicClass value)
        {
            switch (value)
            {
                case LogicClass.None: return DPLogicDNPOper.DPLogicDNPOper_NONE;
                case LogicClass.Class0: return DPLogicDNPOper.DPLogicDNPOper_DNP_CLASS0;
                case LogicClass.Class1: return DPLogicDNPOper.DPLogicDNPOper_DNP_CLASS1;
                case LogicClass.Class2: return DPLogicDNPOper.DPLogicDNPOper_DNP_CLASS2;
                case LogicClass.Class3: return DPLogicDNPOper.DPLogicDNPOper_DNP_CLASS3;
                // Any class not listed maps to DPLogicDNPOper_NONE.
                default: return DPLogicDNPOper.DPLogicDNPOper_NONE;
            }            
        }

        /// <summary>
        /// resets initial value of setting
        /// to be called after the setting has been set to the target
        /// </summary>
        public override void ResetInitialValue()
        {
            // Copies the list but shares its int arrays. SetValueByStructure builds a new list
            // with new arrays, so later edits do not reach this snapshot.
            m_LogicInitalValue = m_LogicValue.ToList();
        }

        public override IEnumerable<string> MultiValuePresentation
        {
            get
            {
                var list = GetValueByStructure();
                var description = new List<string>();

                foreach (var item in list)
                {
                    // One line per term: the class name padded to 10 characters, then cell
                    // address, group and name separated by spaces, e.g. "Class1    " followed by
                    // the address.
                    description.Add(
                        String.Format("{0}{1} {2} {3}",
                            item.LClass.ToString().PadRight(10),
                            item.CellAddress,
                            item.Group,
                            item.Name));
                }
                
                return description;
            }
        }
    }
}
