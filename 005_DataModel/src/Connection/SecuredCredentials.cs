/*
 * Pairs a user name with a SecureString password for ISecuredCredentials; the constructor stores
 * both as given, and both can still be reassigned afterwards.
 */
using VelraBex.Infrastructure.Domain.Connection;
using System.Net.NetworkInformation;
using System.Security;

namespace DataModel.Connection
{
    public class SecuredCredentials : ISecuredCredentials
    {
        public SecuredCredentials(string username, SecureString password)
        {
            UserName = username;
            Password = password;
        }

        public string UserName { get; set; }
        public SecureString Password { get; set; }
    }
}
