using System.Security;

namespace VelraBex.Infrastructure.Domain.Connection
{
    public interface ISecuredCredentials
    {
        string UserName { get; set; }
        SecureString Password { get; set; }
    }
}
