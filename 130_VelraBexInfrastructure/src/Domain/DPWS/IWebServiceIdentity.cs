using System;

namespace VelraBex.Infrastructure.Domain.DPWS
{
    public interface IWebServiceIdentity
    {
        Uri Endpoint { get; }
        string Name { get; }
        Uri Namespace { get; }
        string ServiceId { get; }
    }
}
