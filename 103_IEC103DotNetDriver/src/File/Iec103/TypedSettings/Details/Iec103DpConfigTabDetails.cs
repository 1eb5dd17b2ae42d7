/*
 * Details for a DP config-tab setting. Only the logic item list is supported, built from the
 * native config-tab table. Asking for index strings throws.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Exceptions;
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System.Collections.ObjectModel;

    internal class Iec103DpConfigTabDetails : Iec103SettingDetails
    {
        public Iec103DpConfigTabDetails(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
        }

        protected override LogicItemList GetLogicItemList()
        {
            // The table is fetched again whenever the cache is empty. Its length decides how many
            // items are built.
            var dPConfigSelectTabItem = AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPConfigTabDetails(SettingId.model, (int)SettingId.recNum);
            return this.NativeItem_To_LogicItemsList(dPConfigSelectTabItem.GetLength(0), dPConfigSelectTabItem);
        }

        /// <summary>
        /// So LazyIndexStrings throws Iec103NotImplementedException for this type.
        /// </summary>
        protected override ReadOnlyCollection<string> GetIndexStrings()
        {
            throw new Iec103NotImplementedException();
        }
    }
}
