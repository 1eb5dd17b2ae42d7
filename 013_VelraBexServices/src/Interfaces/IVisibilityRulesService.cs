/*
 * Declares a service that applies visibility dependency rules to a list of PGroup items.
 */
using DataModel.G5;
using VelraBex.Infrastructure.Services;
using System.Collections.Generic;

namespace VelraBex.Services.Interfaces
{
    public interface IVisibilityRulesService : IService
    {
        void ApplyVisibilityDependencyRules(List<PGroup> groups);
    }
}
