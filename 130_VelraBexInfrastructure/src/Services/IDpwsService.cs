using System;
using System.Collections.Generic;
using VelraBex.Infrastructure.Domain.DPWS;

namespace VelraBex.Infrastructure.Services
{
    /// <summary>
    /// Device discovery (WS-Discovery probe, then metadata query).
    /// </summary>
    public interface IDpwsService : IService
    {
        event Action<IDiscoveredDeviceIdentity> DeviceFound;
        IList<IDiscoveredDeviceIdentity> FindDevices(IDiscoveryBoundaries boundaries);
        IDiscoveredDeviceIdentity FindDevice(IDiscoveryBoundaries boundaries, string ipAddress);
        IDiscoveredDeviceDetails GetDeviceDetails(IDiscoveredDeviceIdentity identity);
    }
}
