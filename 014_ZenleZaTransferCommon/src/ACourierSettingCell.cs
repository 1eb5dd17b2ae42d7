/*
 * Each constructor reads its first argument as a base-16 integer, so "1F" becomes 31, and passes
 * it with any other strings to ASettingCell.
 */
using Studio.Data.Driver.File;
using System;

namespace ZenleZa.Transfer.Common
{
    public class ACourierSettingCell : ASettingCell
    {
        public ACourierSettingCell(string a) : base(Convert.ToInt32(a, 16)) { }
        public ACourierSettingCell(string a, string v) : base(Convert.ToInt32(a, 16), v) { }
        public ACourierSettingCell(string a, string v, string n) : base(Convert.ToInt32(a, 16), v, n) { }
    }
}
