/*
 * Details for a DP logic DNP setting. It works like the logic details, but each term carries a DNP
 * class instead of an operator. Every built item also gets the shared operator-description
 * strings. The item table, the term list and the index strings are cached lazily. Refresh replaces
 * the value struct and keeps the index strings.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base;
    using IEC103DotNetDriver.Module;
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal class Iec103DpLogicDnpDetails : Iec103DpLogicCommonDetails
    {
        /// <summary>
        /// Null when Refresh was given something that is not an
        /// Iec103SettingValueStruct_DPLogicDNP.
        /// </summary>
        private Iec103SettingValueStruct_DPLogicDNP mVsDpLogicDnp;

        public Iec103DpLogicDnpDetails(Iec103SettingIdByDotNet settingId, Iec103SettingValueStruct_DPLogicDNP vsDpLogicDnp)
            : base(settingId)
        {
            // Stores the struct and clears the caches through the same Refresh used later.
            this.Refresh(vsDpLogicDnp);
        }

        public override void Refresh(object vbInstance)
        {
            this.mVsDpLogicDnp = vbInstance as Iec103SettingValueStruct_DPLogicDNP;
            // The base receives null; only this class reads the struct.
            base.Refresh(null);
        }

        protected override bool IndexStringsCanBeRefreshedAgain
        {
            get
            {
                // The descriptions depend only on SettingId.model, so they are fetched once.
                return false;
            }
        }

        protected override LogicItemList GetLogicItemList()
        {
            // Uses the DNP builder so each item also carries the index strings.
            return this.NativeDNPItem_To_LogicItemsList(this.LazyItemTab.GetLength(0), this.LazyItemTab);
        }

        protected override ReadOnlyCollection<string> GetIndexStrings()
        {
            List<string> list = new List<string>();
            var chr = AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPLogicDNPOperDescTab(this.SettingId.model);
            // Reads exactly five entries and cuts each at its trailing null characters, unlike the
            // logic class, which keeps the whole array.
            for (int index = 0; index < 5; ++index)
            {
                list.Add(NativeMethods.TrimEndNullChar(chr[index]));
            }
            return list.AsReadOnly();
        }

        protected override DPConfigSelectTabItem[] GetItemTab()
        {
            return AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPLogicDNPTabDetails(this.SettingId.model, (int)this.SettingId.recNum);
        }

        /// <summary>
        /// The index strings are fetched only when there is at least one term, so termCnt 0 never
        /// triggers the native call. Every item shares the same collection instance.
        /// </summary>
        protected override LogicItemList GetVbsLogicItemList()
        {
            LogicItemList objModulIec103Setting = new LogicItemList();
            IList<string> indexStrings = new List<string>();
            var dPConfigSelectTabItem = this.LazyItemTab;
            for (var index = 0; index < this.mVsDpLogicDnp.termCnt; ++index)
            {
                if (index == 0)
                {
                    indexStrings = this.LazyIndexStrings;
                }
                // A term's index selects its table row; an index outside the table throws.
                var dNPItem = new LogicItem(this.mVsDpLogicDnp.termTab[index].index, new string(dPConfigSelectTabItem[this.mVsDpLogicDnp.termTab[index].index].MPAGrpText),
                    this.NativeToBool(dPConfigSelectTabItem[this.mVsDpLogicDnp.termTab[index].index].visible),
                    new string(dPConfigSelectTabItem[this.mVsDpLogicDnp.termTab[index].index].FktGrpText),
                    new string(dPConfigSelectTabItem[this.mVsDpLogicDnp.termTab[index].index].DescrText));
                dNPItem.LClass = this.NativeToLogicClass(this.mVsDpLogicDnp.termTab[index].oper);
                dNPItem.IndexStrings = indexStrings;
                objModulIec103Setting.Add(dNPItem);
            }
            return objModulIec103Setting;
        }

        /// <summary>
        /// OFF and any unlisted value both map to LogicClass.None.
        /// </summary>
        private LogicClass NativeToLogicClass(DPLogicDNPOper value)
        {
            switch (value)
            {
                case DPLogicDNPOper.IEC103_VS_DP_LOGIC_DNP_OPER_CLASS0:
                    return LogicClass.Class0;
                case DPLogicDNPOper.IEC103_VS_DP_LOGIC_DNP_OPER_CLASS1:
                    return LogicClass.Class1;
                case DPLogicDNPOper.IEC103_VS_DP_LOGIC_DNP_OPER_CLASS2:
                    return LogicClass.Class2;
                case DPLogicDNPOper.IEC103_VS_DP_LOGIC_DNP_OPER_CLASS3:
                    return LogicClass.Class3;
                case DPLogicDNPOper.IEC103_VS_DP_LOGIC_DNP_OPER_OFF:
                    return LogicClass.None;
                default:
                    return LogicClass.None;
            }

        }
        /// <summary>
        /// Builds items in the same way as the base NativeItem_To_LogicItemsList, and also attaches
        /// the shared index strings. With count 0, LazyIndexStrings is not read.
        /// </summary>
        private LogicItemList NativeDNPItem_To_LogicItemsList(int count, DPConfigSelectTabItem[] itemTab)
        {
            LogicItem dNPItem = null;
            LogicItemList objModulIec103Setting = new LogicItemList();
            IList<string> indexStrings = new List<string>();
            for (int index = 0; index < count; ++index)
            {
                if (index == 0)
                {
                    indexStrings = LazyIndexStrings;
                }
                dNPItem = new LogicItem(index, new string(itemTab[index].MPAGrpText),
                    itemTab[index].visible == Iec103Bool_t.IEC103_FALSE ? false : true,
                    new string(itemTab[index].FktGrpText), new string(itemTab[index].DescrText));
                dNPItem.IndexStrings = indexStrings;
                objModulIec103Setting.Add(dNPItem);
            }
            return objModulIec103Setting;
        }
        /// <summary>
        /// Calls GetVbsLogicItemList directly, skipping the cache, so each call returns a newly
        /// built list.
        /// </summary>
        public LogicItemList GetCloneVbsLogicItemList()
        {
            return GetVbsLogicItemList();
        }
    }
}
