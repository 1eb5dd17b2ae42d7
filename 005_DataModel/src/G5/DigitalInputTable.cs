/*
 * Holds a custom rule together with integer-keyed validation rows. The constructor creates the
 * rows dictionary empty, so callers can add to it straight away.
 */
using System.Collections.Generic;

namespace DataModel.G5
{
    public class DigitalInputTable : Table
    {
        public DependencyRules.CustomRuleDefinition CustomRule { get; set; }

        public Dictionary<int, DependencyRules.IDigitalInputRuleValidationItem> ValidationRows { get; set; }

        public DigitalInputTable(DependencyRules.CustomRuleDefinition rule)
        {
            CustomRule = rule;

            this.ValidationRows = new Dictionary<int, DependencyRules.IDigitalInputRuleValidationItem>();
        }
    }
}
