/*
 * Base for controller clients that share one SafeRepositoryRestClient and build relative URLs
 * under a base path. The base path comes either from the subclass's ControllerNameAttribute or
 * from the constructor. The URL helpers use the calling member's name as the last path segment: a
 * method named GetItems on a client with base path Product yields Product/GetItems, followed by
 * any args.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;

namespace SR.Client.Contracts.Utils
{
	public class BaseClient
	{
		#region Constructors

		public BaseClient(SafeRepositoryRestClient client)
		{
			Client = client;
			// With inherit set to false, only an attribute on the concrete type counts, so a
			// subclass of an attributed client needs its own attribute.
			var attribute = GetType().GetCustomAttribute<ControllerNameAttribute>(false);

			if (attribute == null)
			{
				throw new Exception("You must define the ControllerNameAttribute for " + GetType().Name);
			}

			BaseUrl = attribute.Name;
		}

		public BaseClient(SafeRepositoryRestClient client, string baseUrl)
		{
			Client = client;
			BaseUrl = baseUrl;
		}

		#endregion

		#region Properties

		public readonly string BaseUrl;
		protected readonly SafeRepositoryRestClient Client;

		#endregion

		#region Methods

		/// <summary>
		/// Values are neither encoded nor separated from the prefix by '&amp;'. For example, prefix
		/// "?", name "id" and values 1 and 2 give "?id=1&amp;id=2". An empty sequence gives an
		/// empty string without the prefix.
		/// </summary>
		public string GetParameterValueFromList(string prefix, string parameterName, IEnumerable<string> values)
		{
			var list = values as string[] ?? values.ToArray();

			if (!list.Any()) return string.Empty;

			var str = new StringBuilder();
			str.Append(prefix);
			var first = true;

			foreach (var value in list)
			{
				if (!first)
				{
					str.Append("&");
				}
				else
				{
					first = false;
				}

				str.Append(parameterName + "=" + value);
			}

			return str.ToString();
		}

		/// <summary>
		/// args follows the method name with no separator, so "?x=1" gives Base/Method?x=1.
		/// </summary>
		public string GetServiceUrl(string args = "", [CallerMemberName] string method = "")
		{
			return BaseUrl + "/" + method + args;
		}

		public string GetServiceUrlWithId(string id, string args = "", [CallerMemberName] string method = "")
		{
			return BaseUrl + "/" + id + "/" + method + args;
		}

		public string GetServiceUrlWithProductInfos(string productRef, string serialNumber, string args = "", [CallerMemberName] string method = "")
		{
			return BaseUrl + "/" + productRef + "/" + serialNumber + "/" + method + args;
		}

		#endregion
	}
}
