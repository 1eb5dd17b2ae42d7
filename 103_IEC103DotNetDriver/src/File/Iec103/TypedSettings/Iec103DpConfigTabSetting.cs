/*
 * Backs a configuration-table setting that holds at most one selected index, stored as currIndex
 * in the cached dpConfigTab structure, where noValueIndex stands for no selection. A details
 * object supplies the possible logic items and is refreshed whenever the value structure is
 * re-read successfully.
 */
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.File.Iec103.TypedSettings.Details;
using IEC103DotNetDriver.Module;
using Studio.Data.Driver;
using System;
using System.Collections.Generic;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103DpConfigTabSetting : AIec103Setting
    {
        private Iec103DpConfigTabDetails mIec103SettingDetails;

        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_DPConfigTab;
            }
        }

        public override bool CapeExportable => true;

        public override string CapeType => "08";

        public Iec103DpConfigTabSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            mIec103SettingDetails = new Iec103DpConfigTabDetails(SettingId);            
            ResetInitialValue();
        }

        public override int RefreshValueStructure()
        {
            //value structure could be different in each target
            var ret = base.RefreshValueStructure();
            // The details are refreshed only when the base refresh returns 0, so a failed refresh
            // leaves the old item list in place.
            if (ret == 0 && mIec103SettingDetails != null)
            {
                mIec103SettingDetails.Refresh(null);
            }
            return ret;
        }

        protected override List<int> GetValueByIndex()
        {
            var selectedIndexes = new List<int>();
            var dpConfigTab = ValueStructCache.dpConfigTab;            
            // Yields an empty list for no selection or a negative index; otherwise a list holding
            // just currIndex.
            if( dpConfigTab.currIndex != dpConfigTab.noValueIndex && dpConfigTab.currIndex > -1 )
            {
                selectedIndexes.Add(dpConfigTab.currIndex);
            }
            return selectedIndexes;
        }

        protected override void SetValueByIndex(List<int> selectedIndexes)
        {
            if (selectedIndexes == null)
            {
                return;
            }
            var dpConfigTab = ValueStructCache.dpConfigTab;
            // An empty list clears the selection; from a longer list only the first index is kept,
            // so [3, 7] stores 3.
            if (selectedIndexes.Count == 0)
            {
                dpConfigTab.currIndex = dpConfigTab.noValueIndex;
            }
            else
            {
                dpConfigTab.currIndex = selectedIndexes[0];
            }            
            WriteValueStructure();
        }

        public override LogicItemList IndexStrings_AsPossibleLogicItems()
        {
            return mIec103SettingDetails.LazyLogicItemList;
        }

        public override Int32 PossibleValuesCount()
        {
            // Counts possible values by model and record number rather than by the setting id
            // object.
            return AIec103DotNetFileDll.Iec103GetSettingPossibleValuesCount(SettingId.model, (int)SettingId.recNum);
        }

        public override void ResetInitialValue()
        {
            // Stores the current selection as an index list, the same form SetValueByIndex takes.
            m_TabInitialValue = GetValueByIndex();
        }
    }
}
