/*
 * Backs an OR-ed logic setting whose value is a plain list of selected indexes, held in termTab of
 * the cached dpLogicOred structure up to termMaxCnt entries. Selections go in and out as index
 * lists through GetValueByIndex and SetValueByIndex. A details object supplies the possible logic
 * items used for display.
 */
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.File.Iec103.TypedSettings.Details;
using IEC103DotNetDriver.Module;
using Studio.Data.Driver;
using Studio.Data.Driver.IEC103DllWrapper.File;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpLogicOredSetting : AIec103Setting
    {
        private Iec103DpLogicOredDetails mIec103SettingDetails;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Vvs;
            }
        }

        public override string MaxValue
        {
            get
            {
                // The term capacity acts as the maximum.
                return ValueStructCache.dpLogicOred.termMaxCnt.ToString();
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

        public override string CapeType => "20";

        public Iec103DpLogicOredSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            mIec103SettingDetails = new Iec103DpLogicOredDetails(SettingId);
            ResetInitialValue();
        }

        public override int RefreshValueStructure()
        {
            //value structure could be different in each target
            var ret = base.RefreshValueStructure();
            if (ret == 0 && mIec103SettingDetails != null)
            {
                // Refreshed only after a successful base refresh, and with null, since this
                // details type is built from the setting id alone.
                mIec103SettingDetails.Refresh(null);
            }
            return ret;
        }

        protected override List<int> GetValueByIndex()
        {
            var selectedIndexes = new List<int>();
            var valueStruct = ValueStructCache;
            // If the cached structure is not of the OR-ed logic type, the selection reads as empty
            // rather than interpreting another layout.
            if (Iec103Value_t.IEC103LIB_VALUE_DPLOGICOR != valueStruct.type)
            {
                return selectedIndexes;
            }
            var dpLogicOred = ValueStructCache.dpLogicOred;
            for (int i = 0; i < dpLogicOred.termCnt; ++i)
            {
                selectedIndexes.Add(dpLogicOred.termTab[i]);
            }
            return selectedIndexes;
        }

        protected override void SetValueByIndex(List<int> selectedIndexes)
        {
            // A null list writes nothing.
            if (selectedIndexes == null)
            {
                return;
            }
            var valueStruct = ValueStructCache.dpLogicOred;
            var count = selectedIndexes.Count;
            // Selections longer than the capacity are cut, so 12 indexes with termMaxCnt 10 keep
            // the first 10. Entries past the new count keep their old contents.
            valueStruct.termCnt = count > valueStruct.termMaxCnt
                                      ? valueStruct.termMaxCnt
                                      : count;
            for (int i = 0; i < valueStruct.termCnt; ++i)
            {
                valueStruct.termTab[i] = selectedIndexes[i];
            }
            WriteValueStructure();
        }

        public override LogicItemList IndexStrings_AsPossibleLogicItems()
        {
            return mIec103SettingDetails.LazyLogicItemList;
        }

        public override Int32 PossibleValuesCount()
        {
            return AIec103DotNetFileDll.Iec103GetSettingPossibleValuesCount(SettingId.model, (int)SettingId.recNum);
        }

        public override void ResetInitialValue()
        {
            // The initial value is the index list, in the same form SetValueByIndex accepts.
            m_TabInitialValue = GetValueByIndex();
        }

        public override IEnumerable<String> MultiValuePresentation
        {
            get
            {
                var logicItems = new List<String>();
                //indexes
                var idLst = GetValueByIndex();
                //logic item list
                var list = IndexStrings_AsPossibleLogicItems();

                String threeStr;
                LogicItem tmpItem;

                foreach (var index in idLst)
                {
                    // Each selected index is used as a position in the possible-items list, so it
                    // must lie within that list's range.
                    tmpItem = list[index];                    
                    // Lines are cell address, group and name separated by single spaces.
                    threeStr = String.Format("{0} {1} {2}", tmpItem.CellAddress, tmpItem.Group, tmpItem.Name);
                    logicItems.Add(threeStr);
                }
                
                return logicItems;
            }
        }
    }
}
