/*
 * Flags for report entries; the two members are separate bits, so Diagnostic | Standard equals 3.
 */
#region ========================================================================= USING =====================================
using System;
#endregion

namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    [Flags]
    public enum ReportEntryType
    {
        Diagnostic = 0x0001,
        Standard = 0x0002
    }
}
