/*
 * Details for a DP selection-tab setting. Its only data is the list of option texts read from the
 * native table. Asking for a logic item list throws.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details
{
    using IEC103DotNetDriver.Bridge;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base;
    using IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Exceptions;
    using IEC103DotNetDriver.Module;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal class Iec103DpSelectionTabDetails : Iec103SettingDetails
    {
        public Iec103DpSelectionTabDetails(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
        }

        protected override ReadOnlyCollection<string> GetIndexStrings()
        {
            List<string> list = new List<string>();
            var chr = AIec103DotNetFileDll.Iec103GetSettingValueStruct_DPSelectionTabDetails(SettingId.model, (int)SettingId.recNum);
            var length = chr.GetLength(0);
            for (var index = 0; index < length; ++index)
            {
                // Each entry is cut at its trailing terminal characters; the list keeps the native
                // order.
                list.Add(NativeMethods.TrimEndTerminalChars(chr[index]));
            }

            return list.AsReadOnly();
        }

        /// <summary>
        /// So LazyLogicItemList throws for this type.
        /// </summary>
        protected override LogicItemList GetLogicItemList()
        {
            throw new Iec103NotImplementedException();
        }
    }
}
