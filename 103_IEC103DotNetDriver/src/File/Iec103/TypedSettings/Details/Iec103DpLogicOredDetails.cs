/*
 * Details for a DP logic-ored setting. Everything comes from one native table that is cached as
 * LazyItemTab. The index strings are the texts of its visible rows, and the logic item list covers
 * all rows. It has no term list, so GetVbsLogicItemList throws.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Exceptions;
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal class Iec103DpLogicOredDetails : Iec103DpLogicCommonDetails
    {
        public Iec103DpLogicOredDetails(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            // No value struct is involved, so the constructor only clears the caches.
            this.Refresh(null);
        }

        /// <summary>
        /// The argument is ignored. Index strings use the default refresh rule and are cleared
        /// along with the table.
        /// </summary>
        public override void Refresh(object vbInstance)
        {
            base.Refresh(null);
        }

        protected override DPConfigSelectTabItem[] GetItemTab()
        {
            return AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPLogicOredDetails(SettingId.model, (int)SettingId.recNum);
        }

        /// <summary>
        /// Hidden rows are skipped, so list positions can differ from table rows. Visibility [true,
        /// false, true] puts rows 0 and 2 at positions 0 and 1. Only IEC103_TRUE counts as visible
        /// here.
        /// </summary>
        protected override ReadOnlyCollection<string> GetIndexStrings()
        {
            List<string> list = new List<string>();
            var dPConfigSelectTabItem = this.LazyItemTab;
            var length = dPConfigSelectTabItem.GetLength(0);
            for (var index = 0; index < length; ++index)
            {
                if (Iec103Bool_t.IEC103_TRUE == dPConfigSelectTabItem[index].visible)
                    list.Add(new string(dPConfigSelectTabItem[index].MPAGrpText));
            }
            return list.AsReadOnly();
        }

        protected override LogicItemList GetLogicItemList()
        {
            return this.NativeItem_To_LogicItemsList(this.LazyItemTab.GetLength(0), this.LazyItemTab);
        }

        /// <summary>
        /// So LazyVbsLogicItemList throws for this type.
        /// </summary>
        protected override LogicItemList GetVbsLogicItemList()
        {
            throw new Iec103NotImplementedException();
        }
    }
}
