/*
 * Declares a service that applies operation delay hiding to a list of PGroup settings.
 */
using DataModel.G5;
using VelraBex.Infrastructure.Services;
using System.Collections.Generic;

namespace VelraBex.Services.Interfaces
{
    public interface IOperationDelayHidingService : IService
    {
        void ApplyOperationDelayHidingForGroupSettings(List<PGroup> groups);
    }
}
