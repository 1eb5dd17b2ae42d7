/*
 * Declares a source of RestSharp parameters, with the same shape as the rest client's
 * GetParameters delegate.
 */
using System.Collections.Generic;
using RestSharp;

namespace SR.Client.Contracts.Services
{
	public interface IRequestParameterProvider
	{
		#region Methods

		IEnumerable<Parameter> GetParameters();

		#endregion
	}
}
