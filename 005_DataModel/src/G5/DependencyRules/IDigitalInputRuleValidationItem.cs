/*
 * Holds three rule result strings for a digital input, plus an unmet-rule state and a tooltip.
 */
namespace DataModel.G5.DependencyRules
{
    public interface IDigitalInputRuleValidationItem
    {
        string FirstRuleResult { get; set; }

        string SecondRuleResult { get; set; }

        string ThirdRuleResult { get; set; }

        bool IsRuleNotMet { get; }

        string Tooltip { get; }
    }
}
