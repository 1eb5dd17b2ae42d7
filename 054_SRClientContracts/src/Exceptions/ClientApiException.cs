/*
 * Carries a reason category and the HTTP status along with the message; SafeRepositoryRestClient
 * raises it with the response body as the message.
 */
using System;
using System.Net;

namespace SR.Client.Contracts.Exceptions
{
	public class ClientApiException : Exception
	{
		public ClientApiException(ClientApiReason reason, string message, HttpStatusCode statusCode)
			: base(message)
		{
			this.reason = reason;
			StatusCode = statusCode;
		}

		private readonly ClientApiReason reason;

		public ClientApiReason Reason
		{
			get
			{
				return this.reason;
			}
		}

		public HttpStatusCode StatusCode { get; private set; }
	}
}
