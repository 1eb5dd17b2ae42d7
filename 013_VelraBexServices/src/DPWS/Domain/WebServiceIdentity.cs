/*
 * Describes one hosted service from a devprof Hosted element: its address, service id and type.
 * The type is written as "prefix:Name". In it, the prefix is looked up among the document's
 * namespace declarations to give the namespace URI.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using VelraBex.Infrastructure.Domain.DPWS;

namespace VelraBex.Services.DPWS.Domain
{
	public sealed class WebServiceIdentity : IWebServiceIdentity
	{
		internal WebServiceIdentity(XElement hostElement, XAttribute[] namespaces)
		{
			XNamespace nsDevProf = "http://schemas.xmlsoap.org/ws/2006/02/devprof";
			XNamespace nsAddressing = "http://schemas.xmlsoap.org/ws/2004/08/addressing";

			XElement elementEndpoint = hostElement.Descendants(nsAddressing + "Address").FirstOrDefault();
			XElement elementServiceId = hostElement.Descendants(nsDevProf + "ServiceId").FirstOrDefault();
			XElement elementTypes = hostElement.Descendants(nsDevProf + "Types").FirstOrDefault();

			// Splitting "p:Name" on ':' gives prefix "p" at index 0 and local name "Name" at index
			// 1.
			string[] types = elementTypes?.Value.Split(":".ToCharArray());
			// Single requires exactly one declaration whose local name equals the prefix, and
			// throws if there are none or several.
			string ns = namespaces.Single(attribute => attribute.Name.LocalName == types?[0]).Value;

			ServiceId = elementServiceId?.Value;
			Endpoint = CreateUri(elementEndpoint);
			Namespace = CreateUri(ns);
			Name = types?[1];
		}

		public Uri Endpoint { get; }

		public string Name { get; }

		public Uri Namespace { get; }

		public string ServiceId { get; }

		/// <summary>
		/// A missing element gives null; a present one must hold a valid absolute URI or the Uri
		/// constructor throws.
		/// </summary>
		private static Uri CreateUri(XElement element)
		{
			return element == null ? null : new Uri(element.Value);
		}

		private static Uri CreateUri(string uri)
		{
			return uri == null ? null : new Uri(uri);
		}
	}
}
