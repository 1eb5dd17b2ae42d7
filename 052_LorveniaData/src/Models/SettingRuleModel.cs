using System.Collections.Generic;
using Lorvenia.Data.Enums;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// One rule of a mapped setting: how it converts and the conditions it tests.
    /// </summary>
    public class SettingRuleModel
    {
        public ConversionType ConversionType { get; set; }

        public IList<ConditionModel> Conditions { get; set; }
    }
}
