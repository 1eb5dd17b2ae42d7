using System.Collections.Generic;
using System.Linq;
using DataModel.G5;

namespace RelayCom.Utils
{
    /// <summary>
    /// Dependency rules written into a view: an IF literal whose flag is the rule kind, then the
    /// source parameter, the rule value parameter and the target parameters, closed by an
    /// ENDIF literal. The rule shows (or enables) its targets while the source has the rule's
    /// value; an inversion rule while it has not.
    /// </summary>
    public static class DependencyRuleHelper
    {
        /// <summary>
        /// The index of the rule's last row (its ENDIF), or for an Independent marker the row it
        /// marks.
        /// </summary>
        public static int AvoidDependencyRule(List<Parameter> items, int index, ParameterFlag flag)
        {
            if (flag == ParameterFlag.Independent)
            {
                return index + 1;
            }

            for (int i = index + 1; i < items.Count; i++)
            {
                if (items[i].IsLiteral && items[i].LiteralValue == (int)VS4LiteralValue.ENDIF)
                {
                    return i;
                }
            }

            return items.Count - 1;
        }

        /// <summary>
        /// Parses the rule starting at row i of the group, if any, and moves i to its last row.
        /// </summary>
        public static void ParseDependencyRules(ref int i, PGroup group)
        {
            var row = group.VS_Parameter.ChildItems[i];
            if (row.IsLiteral && row.LiteralValue == (int)VS4LiteralValue.IF)
            {
                i = ParseDependencyRule(group.VS_Parameter, i, RuleViewType.Group, row.VepsetFlag);
            }
        }

        /// <summary>
        /// Adds the rule starting at row index to the source's database; returns its last row.
        /// </summary>
        public static int ParseDependencyRule(Parameter group, int index, RuleViewType viewType, ParameterFlag ruleFlag)
        {
            var rows = group.ChildItems;
            int end = AvoidDependencyRule(rows, index, ruleFlag);
            var body = rows.Skip(index + 1).Take(end - index - 1).Where(p => !p.IsLiteral).ToList();
            if (body.Count >= 3)
            {
                var rule = new RuleDefinition
                {
                    Source = body[0],
                    Rule = body[1],
                    Targets = body.Skip(2).Select(t => new RuleTargetParameter(t)).ToList(),
                    RuleFlag = ruleFlag,
                    ViewType = viewType
                };
                body[0].ParameterDB?.AddRule(rule);
            }

            return end;
        }

        /// <summary>
        /// Evaluates the rule at the value index and stores the result on its targets.
        /// </summary>
        public static void ApplyRule(RuleDefinition rule, int index, bool applyToAll)
        {
            bool matches = rule.Source.GetUserValue(index) == rule.Rule.GetUserValue(0);
            if (rule.RuleFlag == ParameterFlag.VISIBILITY_INVERSION_RULE)
            {
                matches = !matches;
            }

            foreach (var target in rule.Targets)
            {
                if (applyToAll || target.ResultArray.Length <= 1)
                {
                    target.Result = matches;
                }
                else if (index < target.ResultArray.Length)
                {
                    target.ResultArray[index] = matches;
                }

                target.IsApplied = true;
            }
        }
    }
}
