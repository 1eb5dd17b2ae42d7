using VelraBex.Infrastructure.Services;

namespace VelraBex.Services
{
    /// <summary>
    /// Connection to devices, found through device discovery.
    /// </summary>
    public class ConnectionService : IConnectionService
    {
        private readonly IDpwsService dpwsService;

        public ConnectionService(IDpwsService dpwsService)
        {
            this.dpwsService = dpwsService;
        }
    }
}
