/*
 * Wraps a RestSharp client that keeps cookies across calls and can go through a proxy.
 * ExecuteRequest normalizes the URL and builds a JSON request with the delegate's parameters and
 * the configured timeout. It then attaches any documents, executes the request, and returns the
 * response or throws ClientApiException when the status is not expected. GetResult deserializes
 * the body afterwards.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using Framework.SR.Services.WebAPI.SafeRepositoryConfiguration;
using Newtonsoft.Json;
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Exceptions;

namespace SR.Client.Contracts.Utils
{
	public class SafeRepositoryRestClient
	{
		public delegate IEnumerable<Parameter> GetParameters();

		public const string ApplicationJson = "application/json";

		/// <summary>
		/// Called once per request, so the parameters it returns can differ from call to call.
		/// </summary>
		private readonly GetParameters getParamDelegatedFunction;

		private readonly IRestClient restClient;

		public SafeRepositoryRestClient(string serverUrl, GetParameters getParamDelegatedFunction, string proxyUrl)
		{
			this.getParamDelegatedFunction = getParamDelegatedFunction;

			// One CookieContainer serves every request from this instance, so cookies set by a
			// response are sent on later calls.
			this.restClient = new RestClient(serverUrl) { CookieContainer = new CookieContainer() };
			if (!string.IsNullOrEmpty(proxyUrl))
			{
				restClient.Proxy = new WebProxy(proxyUrl);
			}
		}

		/// <summary>
		/// A null expectedResults falls back to the success list in HandleResponse; pass a list
		/// that includes NotFound to receive that response instead of an exception.
		/// </summary>
		public IRestResponse ExecuteRequest(string url, object parameterValue = null, Method method = Method.GET,
			IEnumerable<HttpStatusCode> expectedResults = null, IEnumerable<DocumentParameter> documents = null)
		{
			var request = PrepareRequest(CleanUrlPath(url), parameterValue, method);
			AttachDocuments(request, documents);

			DebugOut(RequestToStr(request) + " ...");
			var before = System.DateTime.Now;
			var response = restClient.Execute(request);
			var after = System.DateTime.Now;
			DebugOut(string.Format("==> response {0} in {1} ms ({2}: {3}/{4})", response.StatusCode, (after - before).TotalMilliseconds, request.Method, restClient.BaseUrl, request.Resource));

			return HandleResponse(request, response, expectedResults);
		}

		/// <summary>
		/// Deserializes response.Content as JSON into T with Json.NET's default settings.
		/// </summary>
		public T GetResult<T>(IRestResponse response)
		{
			return JsonConvert.DeserializeObject<T>(response.Content);
		}

		/// <summary>
		/// Drops empty path segments and URL-encodes each remaining segment with a leading slash,
		/// so "Product//a b/x?k=v w" becomes "/Product/a+b/x?k=v+w". An empty path gives an empty
		/// string.
		/// </summary>
		private static string CleanUrlPath(string url)
		{
			var parts = url.Split('?');

			var result = parts[0].Split('/')
				.Where(path => !string.IsNullOrEmpty(path))
				.Aggregate(string.Empty, (current, path) => current + "/" + HttpUtility.UrlEncode(path));

			if (parts.Length <= 1) return result;

			// Each pair is rebuilt, with '?' before the first pair and '&' before each later one.
			var parameters = parts[1].Split('&');
			var delimiter = "?";
			foreach (var parameter in parameters)
			{
				// Splits on the first '=' only, so values may contain '='; names are left
				// unencoded, and a name without '=' gets an empty value. A value is decoded first,
				// so one the caller encoded (to keep its '&' or '?') is not encoded twice.
				var decomposedParameter = parameter.Split(new[] { '=' }, 2);
				var value = decomposedParameter.Length <= 1 ? string.Empty : HttpUtility.UrlEncode(HttpUtility.UrlDecode(decomposedParameter[1]));
				result += delimiter + decomposedParameter[0] + "=" + value;

				if (delimiter == "?")
				{
					delimiter = "&";
				}
			}

			return result;
		}

		/// <summary>
		/// Bytes take precedence over Content. The file name serves as both the form field name and
		/// the file name.
		/// </summary>
		private void AttachDocuments(RestRequest request, IEnumerable<DocumentParameter> documents)
		{
			if (documents == null) return;

			foreach (var document in documents)
			{
				if (document.Bytes != null)
				{
					request.AddFile(document.FileName, document.Bytes, document.FileName);
				}
				else
				{
					// The stream is copied only when the request is sent, so it must stay open and
					// positioned until Execute runs. Reading Length needs a seekable stream.
					request.Files.Add(new FileParameter
					{
						Name = document.FileName,
						Writer = document.Content.CopyTo,
						FileName = document.FileName,
						ContentLength = document.Content.Length
					});
				}
			}

		}

		private void DebugOut(string str)
		{
		}

		/// <summary>
		/// Any status outside the list, including redirects and error codes, throws
		/// ClientApiException with the response body as its message.
		/// </summary>
		private IRestResponse HandleResponse(RestRequest request, IRestResponse response, IEnumerable<HttpStatusCode> expectedResults)
		{
			// Set Default expected result
			if (expectedResults == null)
				expectedResults = new List<HttpStatusCode>
				{
					HttpStatusCode.OK,
					HttpStatusCode.Created,
					HttpStatusCode.Accepted,
					HttpStatusCode.NonAuthoritativeInformation,
					HttpStatusCode.NoContent,
					HttpStatusCode.ResetContent,
					HttpStatusCode.PartialContent,
				};

            if (expectedResults.ToArray().Contains(response.StatusCode))
				return response;
			
            throw new ClientApiException(ClientApiReason.ResultCodeNotExpected, response.Content, response.StatusCode);
		}

		/// <summary>
		/// Delegate parameters go in first. A JSON body with an explicit content-type header is
		/// added only when parameterValue is non-null.
		/// </summary>
		private RestRequest PrepareRequest(string url, object parameterValue, Method method)
		{

			var request = new RestRequest(url, method)
			{
				RequestFormat = DataFormat.Json,
                Timeout = SafeRepositoryConfiguration.Configuration.SafeRepositoryRequestTimeout
            };

			// A null delegate or a null result from it throws here, before any request is sent.
			foreach (var param in getParamDelegatedFunction())
			{
				request.AddParameter(param);
			}

			if (parameterValue != null)
			{
				request.AddParameter(new Parameter("content-type", ApplicationJson, ParameterType.HttpHeader));
				request.AddParameter(ApplicationJson, JsonConvert.SerializeObject(parameterValue), ParameterType.RequestBody);
			}

			return request;
		}

		/// <summary>
		/// Lists the method, base URL, resource, and every parameter's name and value, including
		/// headers and the body, for DebugOut.
		/// </summary>
		private string RequestToStr(IRestRequest request)
		{
			var sb = new StringBuilder();
			sb.AppendFormat("{0}: {1}/{2} (", request.Method, restClient.BaseUrl, request.Resource);
			foreach (var param in request.Parameters)
			{
				sb.AppendFormat("{0}={1}; ", param.Name, param.Value);
			}
			sb.Append(")");

			return sb.ToString();
		}
	}
}
