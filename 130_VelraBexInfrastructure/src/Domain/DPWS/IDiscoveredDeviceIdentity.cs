using System;
using System.Collections.Generic;

namespace VelraBex.Infrastructure.Domain.DPWS
{
    public interface IDiscoveredDeviceIdentity : IEquatable<IDiscoveredDeviceIdentity>
    {
        Guid DeviceId { get; }
        Uri EndPoint { get; }
        int MetadataVersion { get; }
        IList<string> Scopes { get; }
        IList<ITypeDefinition> Types { get; }
    }
}
