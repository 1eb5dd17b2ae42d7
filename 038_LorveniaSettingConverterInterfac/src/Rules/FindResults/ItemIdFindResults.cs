/*
 * Records where an item id was found within the rules: the rule set's index and full display name,
 * the subset and rule indices, and condition and result values. All seven values are fixed at
 * construction.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles;

namespace Lorvenia.SettingConverter.Interface.Rules.FindResults
{
    public class ItemIdFindResults
    {
        #region Properties

        public IItemId Id { get; }
        public int RuleSetIndex { get; }
        public string RuleSetFullDisplayName { get; }
        public int RuleSubsetIndex { get; }
        public int RuleIndex { get; }
        /// <summary>
        /// Condition and Result are plain integers taken as given; this class does not interpret
        /// them.
        /// </summary>
        public int Condition { get; }
        public int Result { get; }

        #endregion Properties

        #region Constructors

        public ItemIdFindResults(IItemId id, int ruleSetIndex, string ruleSetFullDisplayName,
            int ruleSubsetIndex, int ruleIndex, int condition, int result)
        {
            Id = id;
            RuleSetIndex = ruleSetIndex;
            RuleSetFullDisplayName = ruleSetFullDisplayName;
            RuleSubsetIndex = ruleSubsetIndex;
            RuleIndex = ruleIndex;
            Condition = condition;
            Result = result;
        }

        /// <summary>
        /// For callers that have no result value: it chains to the full constructor with Result set
        /// to 0.
        /// </summary>
        public ItemIdFindResults(IItemId id, int ruleSetIndex, string ruleSetFullDisplayName,
            int ruleSubsetIndex, int ruleIndex, int condition)
            : this(id, ruleSetIndex, ruleSetFullDisplayName, ruleSubsetIndex, ruleIndex, condition, 0)
        {
        }

        #endregion Constructors
    }
}
