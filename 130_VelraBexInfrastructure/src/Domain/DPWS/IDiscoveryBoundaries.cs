using System.Collections.Generic;

namespace VelraBex.Infrastructure.Domain.DPWS
{
    public interface IDiscoveryBoundaries
    {
        ICollection<string> Scopes { get; }
        int Timeout { get; set; }
        ICollection<ITypeDefinition> Types { get; }
    }
}
