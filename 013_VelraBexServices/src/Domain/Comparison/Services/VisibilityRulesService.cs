/*
 * Applies visibility dependency rules to every parameter group, logging and skipping any group
 * whose processing throws. Within a group, IF literals are first parsed into rules. The distinct
 * rules attached to the group's parameters are then collected, and each is applied once.
 */
using DataModel.G5;
using DataModel.G5.DependencyRules.Parameters;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Interfaces;
using RelayCom.Utils;
using RelayCom.VepsetStack;
using System;
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison.Services
{
    public class VisibilityRulesService : IVisibilityRulesService
    {
        private readonly ILogger logger;

        public VisibilityRulesService(ILogger logger)
        {
            this.logger = logger;
        }

        public void ApplyVisibilityDependencyRules(List<PGroup> groups)
        {
            foreach (var group in groups)
            {
                ApplyVisibilityRules(group);
            }
        }

        private void ApplyVisibilityRules(PGroup group)
        {
            try
            {
                // The count is read once, so both loops cover only the children present at this
                // point.
                int cnt = group.VS_Parameter.ChildItems.Count;
                for (int k = 0; k < cnt; k++)
                {
                    Parameter par = group.VS_Parameter.ChildItems[k];
                    if (par.LiteralValue == (int)VS4LiteralValue.IF)
                    {
                        // The returned index replaces k, so after k++ the scan resumes one past it
                        // and skips whatever the parser consumed.
                        k = DependencyRuleHelper.ParseDependencyRule(group.VS_Parameter, k, RuleViewType.FileParseMode, par.VepsetFlag);
                    }
                }

                IList<RuleDefinition> rules = new List<RuleDefinition>();

                for (int k = 0; k < cnt; k++)
                {
                    Parameter par = group.VS_Parameter.ChildItems[k];
                    if (par.ParameterDB is ParameterDB db)
                    {
                        IList<RuleDefinition> parRules = db.GetVisibilityRules(par);
                        if (parRules != null)
                        {
                            foreach (var rule in parRules)
                            {
                                // Contains uses the rule's equality, so a rule shared by several
                                // parameters is applied only once.
                                if (!rules.Contains(rule))
                                {
                                    rules.Add(rule);
                                }
                            }
                        }
                    }
                }

                foreach (var rule in rules)
                {
                    DependencyRuleHelper.ApplyRule(rule, 0, true);
                }
            }
            catch (Exception ex)
            {
                logger.Error(Infrastructure.Enums.LogPrefix.App, "VisibilityRulesService.ApplyVisibilityRules()", ex);
            }
        }
    }
}
