/*
 * Ties an authenticated session to a using block. Each constructor logs in through the auth
 * controller and throws UnauthorizedAccessException when no token comes back, so no scope exists
 * to dispose in that case. Dispose logs out only when a non-empty token was obtained.
 */
using System;
using SR.Services.WebAPI.Contracts;

namespace SR.Client.Contracts.Utils
{
	public class APILoginScope : IDisposable
	{
		private readonly IAuthController client;

		public APILoginScope(IAuthController client, string login, string password)
		{
			this.client = client;
			TokenId = this.client.Login(new SR.Services.WebAPI.Contracts.Data.UserLoginParameter { Login = login, Password = password });

			if (TokenId == null)
			{
				throw new UnauthorizedAccessException("Login fail.");
			}
		}

		public APILoginScope(IAuthController client)
		{
			this.client = client;
			TokenId = client.LoginSso();

			if (TokenId == null)
			{
				throw new UnauthorizedAccessException("Login fail.");
			}
		}

		public string TokenId { get; private set; }

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Logout is sent only on explicit Dispose; a call with disposing false does nothing.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing && !String.IsNullOrEmpty(TokenId))
			{
				client.Logout();
			}
		}
	}
}
