using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.Infrastructure.Domain.DPWS;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.DPWS;
using VelraBex.Services.DPWS.Domain;

namespace VelraBex.Services
{
    /// <summary>
    /// Device discovery: WS-Discovery probes on every local address (DeviceScanner), then the
    /// device's metadata on request (DeviceDetailsLoader).
    /// </summary>
    public class DpwsService : BaseService, IDpwsService
    {
        public DpwsService(ILogger logger) : base(logger)
        {
        }

        public event Action<IDiscoveredDeviceIdentity> DeviceFound;

        /// <summary>
        /// Every device that answers within the boundaries' timeout.
        /// </summary>
        public IList<IDiscoveredDeviceIdentity> FindDevices(IDiscoveryBoundaries boundaries)
        {
            var found = new List<IDiscoveredDeviceIdentity>();
            var scanner = new DeviceScanner(ToBoundaries(boundaries));
            scanner.OnDeviceFound += device =>
            {
                lock (found)
                {
                    found.Add(device);
                }

                DeviceFound?.Invoke(device);
            };
            scanner.FindDevices();
            lock (found)
            {
                return found.ToList();
            }
        }

        /// <summary>
        /// The device at that address, or null.
        /// </summary>
        public IDiscoveredDeviceIdentity FindDevice(IDiscoveryBoundaries boundaries, string ipAddress)
        {
            return new DeviceScanner(ToBoundaries(boundaries), ipAddress).FindDevice();
        }

        public IDiscoveredDeviceDetails GetDeviceDetails(IDiscoveredDeviceIdentity identity)
        {
            return new DeviceDetailsLoader(identity).Query();
        }

        private static DiscoveryBoundaries ToBoundaries(IDiscoveryBoundaries boundaries)
        {
            if (boundaries is DiscoveryBoundaries discoveryBoundaries)
            {
                return discoveryBoundaries;
            }

            var result = new DiscoveryBoundaries { Timeout = boundaries.Timeout };
            result.Scopes.Clear();
            result.Types.Clear();
            foreach (var scope in boundaries.Scopes)
            {
                result.Scopes.Add(scope);
            }

            foreach (var type in boundaries.Types)
            {
                result.Types.Add(type);
            }

            return result;
        }
    }
}
