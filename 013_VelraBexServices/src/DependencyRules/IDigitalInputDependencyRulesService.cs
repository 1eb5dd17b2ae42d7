/*
 * Contract for re-validating a digital input slot's custom rules, either only those a changed
 * parameter touches or all of them at once.
 */
using DataModel.G5;
using VelraBex.Infrastructure.Services;

namespace VelraBex.Services.DependencyRules
{
    public interface IDigitalInputDependencyRulesService:IService
    {
        void CheckRuleForParameter(IParameterDB parameterDb, DigitalInputTable table, Parameter parameter, int index);

        void ApplyAllCustomRules(IParameterDB parameterDb, DigitalInputTable table, int index);
    }
}
