/*
 * Keeps one set of secured credentials in a static property shared by all callers.
 */
using System.Security;
using DataModel.Connection;
using VelraBex.Infrastructure.Domain.Connection;

namespace VelraBex.Services.Domain
{
	public class TortenorDevice
	{
		public static ISecuredCredentials SecuredCredentials { get; set; }

		public static void SaveSecuredCredentials(string userLogin, SecureString userPassword)
		{
			// An empty login or null password leaves any previously saved credentials in place.
			if (string.IsNullOrEmpty(userLogin) || userPassword == null)
			{
				return;
			}

			SecuredCredentials = new SecuredCredentials(userLogin, userPassword);
		}
	}
}
