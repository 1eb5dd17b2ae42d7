using System.Collections.Generic;

namespace VelraBex.Infrastructure.Domain.DPWS
{
    public interface IDiscoveredDeviceDetails : IDiscoveredDeviceIdentity
    {
        IList<IWebServiceIdentity> Services { get; }
    }
}
