/*
 * Backs a logic setting of up to termMaxCnt terms, each an index combined with a logic operator,
 * stored in the cached dpLogic structure. Structured reads and writes go through LogicItemList via
 * GetValueByStructure and SetValueByStructure, while GetValueByIndex gives only the term indexes.
 * m_LogicValue mirrors the terms as three-int arrays, and ResetInitialValue snapshots it. A
 * details object, refreshed with each new structure, supplies readable item lists.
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
    public class Iec103DpLogicSetting : AIec103Setting
    {
        private Iec103DpLogicDetails mIec103SettingDetails;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Lva;
            }
        }

        public override string MaxValue
        {
            get
            {
                // The term capacity acts as the maximum.
                return ValueStructCache.dpLogic.termMaxCnt.ToString();
            }
        }

        public override ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                return mIec103SettingDetails.LazyIndexStrings;
            }
        }

        public Iec103DpLogicSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {            
            var valueStruct = ValueStructCache.dpLogic;
            mIec103SettingDetails = new Iec103DpLogicDetails(SettingId, ValueStructCache.dpLogic);
            m_LogicValue = new List<int[]>();
            for (int t = 0; t < valueStruct.termCnt; t++)
            {
                // Entries carry the index and the native operator code, with 0 in the third slot,
                // where SetValueByStructure stores the class.
                m_LogicValue.Add(new int[] { valueStruct.termTab[t].index, (int)valueStruct.termTab[t].oper, 0 });
            }
            
            ResetInitialValue();
        }

        public override int RefreshValueStructure()
        {
            //value structure could be different in each target
            var ret = base.RefreshValueStructure();
            if (ret == 0 && mIec103SettingDetails != null)
            {
                // Refreshed only after a successful base refresh, using the newly read dpLogic
                // structure.
                mIec103SettingDetails.Refresh(ValueStructCache.dpLogic);
            }
            return ret;
        }

        protected override LogicItemList GetValueByStructure()
        {            
            // Returns the details object's lazily built item list rather than building one from
            // m_LogicValue.
            return mIec103SettingDetails.LazyVbsLogicItemList;
        }

        private DPLogicOper LogicOperatorToNative(LogicOperators value)
        {
            switch (value)
            {
                case LogicOperators.NOT: return DPLogicOper.DPLogicOper_NOT;
                case LogicOperators.OR: return DPLogicOper.DPLogicOper_OR;
                case LogicOperators.AND: return DPLogicOper.DPLogicOper_AND;
                case LogicOperators.OR_NOT: return DPLogicOper.DPLogicOper_ORNOT;
                case LogicOperators.AND_NOT: return DPLogicOper.DPLogicOper_ANDNOT;
                // Operators not listed fall back to DPLogicOper_OR.
                default: return DPLogicOper.DPLogicOper_OR;
            }
        }

        protected override bool SetValueByStructure(LogicItemList list)
        {
            // An invalid list returns false and leaves the structure and m_LogicValue untouched.
            if (!IsValidParam(list))
            {
                return false;
            }
            var valueStruct = ValueStructCache.dpLogic;            
            // The term count is clamped to the capacity, so 5 items with termMaxCnt 3 keep the
            // first 3. Slots past the new count keep their old contents.
            valueStruct.termCnt = valueStruct.termMaxCnt < list.Count ? valueStruct.termMaxCnt : list.Count;
            
            m_LogicValue = new List<int[]>();                                    
            
            for (int i = 0; i < valueStruct.termCnt; ++i)
            {
                // The operator is converted once and used for both the structure and the
                // m_LogicValue entry, so the two agree.
                var oper = LogicOperatorToNative(list[i].Operator);
                valueStruct.termTab[i].index = list[i].Idx;                                
                valueStruct.termTab[i].oper = oper;
                
                m_LogicValue.Add(new int[] { list[i].Idx, (int)oper, (int)list[i].LClass });
            }
            
            WriteValueStructure();
            return true;
        }

        protected override List<int> GetValueByIndex()
        {
            var selectedIndexes = new List<int>();
            var valueStruct = ValueStructCache;
            // A structure of another type reads as no selection.
            if (Iec103Value_t.IEC103LIB_VALUE_DPLOGIC != valueStruct.type)
            {
                return selectedIndexes;
            }
            var dpLogic = ValueStructCache.dpLogic;
            for (int i = 0; i < dpLogic.termCnt; ++i)
            {
                // Only indexes are returned; operators are dropped here.
                selectedIndexes.Add(dpLogic.termTab[i].index);
            }
            return selectedIndexes;
        }

        public override LogicItemList IndexStrings_AsPossibleLogicItems()
        {
            return mIec103SettingDetails.LazyLogicItemList;
        }

        public override Int32 PossibleValuesCount()
        {
            return AIec103DotNetFileDll.Iec103GetSettingPossibleValuesCount(SettingId.model, (int)SettingId.recNum);
        }

        /// <summary>
        /// resets initial value of setting
        /// to be called after the setting has been set to the target
        /// </summary>
        public override void ResetInitialValue()
        {
            // Copies the list while sharing its arrays. SetValueByStructure replaces the list and
            // arrays rather than editing them, so later edits leave this snapshot intact.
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
                    // Fields are tab-separated, with the operator name padded to 10 characters,
                    // e.g. "AND_NOT   " followed by a tab and the cell address.
                    description.Add(
                        String.Format("{0}\t{1}\t{2}\t{3}",
                            item.Operator.ToString().PadRight(10),
                            item.CellAddress,
                            item.Group,
                            item.Name));
                }
                
                return description;
            }
        }
    }
}
