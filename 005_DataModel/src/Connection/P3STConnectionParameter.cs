/*
 * Connection settings for a named port with a login and a SecureString password; with no
 * constructor, all three start as null.
 */
using VelraBex.Infrastructure.Domain.Connection;
using System.Net.NetworkInformation;
using System.Security;

namespace DataModel.Connection
{
    public class P3STConnectionParameter : IConnectionParameter
    {
        public string PortName { get; set; }
        public string UserLogin { get; set; }
        public SecureString UserPassword { get; set; }
    }
}
