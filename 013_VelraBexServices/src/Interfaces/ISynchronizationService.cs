/*
 * Declares a service that synchronizes parameters as described by a SynchronizationMetadata
 * object.
 */
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Domain.Synchronization;

namespace VelraBex.Services.Interfaces
{
    public interface ISynchronizationService : IService
    {
        void SynchronizeParameters(SynchronizationMetadata synchronizationMetadata);
    }
}
