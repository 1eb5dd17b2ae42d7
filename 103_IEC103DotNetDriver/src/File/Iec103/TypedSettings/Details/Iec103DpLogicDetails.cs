/*
 * Details for a DP logic setting. It combines the native value struct, which holds the terms and
 * their operators, with the item table, which holds the texts for each item. GetVbsLogicItemList
 * resolves each term's index against that table. The operator descriptions are fetched once,
 * because refreshes keep the index strings.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base;
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal class Iec103DpLogicDetails : Iec103DpLogicCommonDetails
    {
        /// <summary>
        /// Null when Refresh was given something that is not an Iec103SettingValueStruct_DPLogic.
        /// </summary>
        private Iec103SettingValueStruct_DPLogic mVsDpLogic;

        public Iec103DpLogicDetails(Iec103SettingIdByDotNet settingId, Iec103SettingValueStruct_DPLogic vsDpLogic)
            : base(settingId)
        {
            // Refresh stores the struct and clears the caches, so the constructor and later
            // refreshes share one path.
            this.Refresh(vsDpLogic);
        }

        public override void Refresh(object vbInstance)
        {
            // The struct is taken from the argument and the base receives null, which it ignores.
            this.mVsDpLogic = vbInstance as Iec103SettingValueStruct_DPLogic;
            base.Refresh(null);
        }

        /// <summary>
        /// The operator descriptions depend only on SettingId.model, so they survive Refresh.
        /// </summary>
        protected override bool IndexStringsCanBeRefreshedAgain
        {
            get
            {
                return false;
            }
        }

        protected override LogicItemList GetLogicItemList()
        {
            // Lists every row of the item table, not just the ones used in the struct's terms.
            return this.NativeItem_To_LogicItemsList(this.LazyItemTab.GetLength(0), this.LazyItemTab);
        }

        protected override ReadOnlyCollection<string> GetIndexStrings()
        {
            List<string> list = new List<string>();
            var chr = AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPLogicOperDescTab(SettingId.model);
            // Reads exactly five operator descriptions, so the native table must have at least
            // five entries.
            for (int index = 0; index < 5; ++index)
            {
                list.Add(new string(chr[index]));
            }
            return list.AsReadOnly();
        }

        protected override DPConfigSelectTabItem[] GetItemTab()
        {
            return AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPLogicTabDetails(this.SettingId.model, (int)this.SettingId.recNum);
        }

        /// <summary>
        /// Any native operator not listed maps to LogicOperators.None.
        /// </summary>
        public LogicOperators NativeToLogicOperator(DPLogicOper value)
        {
            switch (value)
            {
                case DPLogicOper.IEC103_VS_DP_LOGIC_OPER_NOT:
                    return LogicOperators.NOT;
                case DPLogicOper.IEC103_VS_DP_LOGIC_OPER_OR:
                    return LogicOperators.OR;
                case DPLogicOper.IEC103_VS_DP_LOGIC_OPER_AND:
                    return LogicOperators.AND;
                case DPLogicOper.IEC103_VS_DP_LOGIC_OPER_OR_NOT:
                    return LogicOperators.OR_NOT;
                case DPLogicOper.IEC103_VS_DP_LOGIC_OPER_AND_NOT:
                    return LogicOperators.AND_NOT;
                default:
                    return LogicOperators.None;
            }
        }

        /// <summary>
        /// Takes the first termCnt entries of termTab. Each term's index selects the row that
        /// supplies its texts and visibility. For example, a term with index 3 and operator OR
        /// gives an item 3 with row 3's texts and Operator OR. An index outside the table throws.
        /// </summary>
        protected override LogicItemList GetVbsLogicItemList()
        {
            var dPConfigSelectTabItem = this.LazyItemTab;
            LogicItemList objModulIec103Setting = new LogicItemList();
            for (var index = 0; index < this.mVsDpLogic.termCnt; ++index)
            {
                objModulIec103Setting.Add(new LogicItem(this.mVsDpLogic.termTab[index].index, new string(dPConfigSelectTabItem[this.mVsDpLogic.termTab[index].index].MPAGrpText),
                                                        this.NativeToBool(dPConfigSelectTabItem[this.mVsDpLogic.termTab[index].index].visible),
                                                        new string(dPConfigSelectTabItem[this.mVsDpLogic.termTab[index].index].FktGrpText),
                                                        new string(dPConfigSelectTabItem[this.mVsDpLogic.termTab[index].index].DescrText))
                {
                    Operator = this.NativeToLogicOperator(this.mVsDpLogic.termTab[index].oper)
                });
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
