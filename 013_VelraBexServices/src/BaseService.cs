/*
 * Abstract base for services that keeps the logger passed to its constructor for subclasses to
 * use.
 */
using VelraBex.Infrastructure.Services;

namespace VelraBex.Services
{
    public abstract class BaseService : IService
    {
        protected BaseService(ILogger logger)
        {
            Logger = logger;
        }

        protected ILogger Logger { get;  }
    }
}
