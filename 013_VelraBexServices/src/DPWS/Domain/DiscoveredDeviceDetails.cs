/*
 * Builds a device's metadata from a SOAP metadata response on top of an identity it copies. The
 * constructor reads the devprof elements from the parsed XML, turns the URL elements into Uri
 * values or null, and makes one WebServiceIdentity per Hosted element. The XML's namespace
 * declarations are passed to each of them to resolve type prefixes. An empty response gives only
 * the identity and the FriendlyName "Unknown".
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using VelraBex.Infrastructure.Domain.DPWS;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Services.DPWS.Utils;

namespace VelraBex.Services.DPWS.Domain
{
	public class DiscoveredDeviceDetails : DiscoveredDeviceIdentity, IDiscoveredDeviceDetails, IDeviceMetadata
	{
		private IList<string> properties;

		/// <summary>
		/// Initializes object required for executing GetMetaData procedure.
		/// </summary>
		/// <param name="endPoint"></param>
		internal DiscoveredDeviceDetails(Uri endPoint)
			: base(endPoint)
		{
		}

		/// <summary>
		/// With a null or empty response, Services stays null and every metadata property except
		/// FriendlyName stays null, so HasMetadata is false.
		/// </summary>
		internal DiscoveredDeviceDetails(IDiscoveredDeviceIdentity discoveredDeviceIdentity, string soapResponse)
			: base(discoveredDeviceIdentity)
		{
			if (!string.IsNullOrEmpty(soapResponse))
			{
				Services = new List<IWebServiceIdentity>();

				XDocument xdoc = XDocument.Parse(soapResponse);
				XNamespace nsDevprof = "http://schemas.xmlsoap.org/ws/2006/02/devprof";

				// FirstOrDefault takes the first match anywhere in the document; a missing element
				// gives null, which the assignments below turn into a null property.
				XElement element1 = xdoc.Descendants(nsDevprof + "FriendlyName").FirstOrDefault();
				XElement element2 = xdoc.Descendants(nsDevprof + "FirmwareVersion").FirstOrDefault();
				XElement element3 = xdoc.Descendants(nsDevprof + "SerialNumber").FirstOrDefault();
				XElement element4 = xdoc.Descendants(nsDevprof + "Manufacturer").FirstOrDefault();
				XElement element5 = xdoc.Descendants(nsDevprof + "ManufacturerUrl").FirstOrDefault();
				XElement element6 = xdoc.Descendants(nsDevprof + "ModelName").FirstOrDefault();
				XElement element7 = xdoc.Descendants(nsDevprof + "ModelNumber").FirstOrDefault();
				XElement element8 = xdoc.Descendants(nsDevprof + "ModelUrl").FirstOrDefault();
				XElement element9 = xdoc.Descendants(nsDevprof + "PresentationUrl").FirstOrDefault();
				IEnumerable<XElement> source = xdoc.Descendants(nsDevprof + "Hosted");
				XAttribute[] namespaces = NamespacesHelper.CollectNamespaces(xdoc);

				FriendlyName = element1?.Value;
				FirmwareVersion = element2?.Value;
				SerialNumber = element3?.Value;
				Manufacturer = element4?.Value;
				ManufacturerUrl = TryReadUri(element5);
				ModelName = element6?.Value;
				ModelNumber = element7?.Value;
				ModelUrl = TryReadUri(element8);
				PresentationUrl = TryReadUri(element9);
				// ModelNumber must be assigned before this check because OrderCode simply returns
				// it. For a ModelNumber "ABCDE123", DeviceType becomes "ABCDE"; one shorter than
				// five characters leaves DeviceType null.
				if (!(string.IsNullOrEmpty(OrderCode) || OrderCode?.Length < 5))
				{
					DeviceType = OrderCode.Substring(0, 5);
				}

				// Each Hosted element becomes one WebServiceIdentity, in document order.
				foreach (XElement hostElement in source.ToList())
				{
					Services.Add(new WebServiceIdentity(hostElement, namespaces));
				}
			}
			else
			{
				FriendlyName = "Unknown";
			}
		}

		public string DeviceType { get; }

		public string FirmwareVersion { get; }

		public string FriendlyName { get; }

		/// <summary>
		/// True only when FriendlyName, ModelName and FirmwareVersion are all non-empty.
		/// </summary>
		public bool HasMetadata => !string.IsNullOrEmpty(FriendlyName) && !string.IsNullOrEmpty(ModelName) && !string.IsNullOrEmpty(FirmwareVersion);

		public string IpAddress => EndPoint.Host;

		public string Manufacturer { get; }

		public Uri ManufacturerUrl { get; }

		public string ModelName { get; }

		public string ModelNumber { get; }

		public Uri ModelUrl { get; }

		public string OrderCode => ModelNumber;

		public Uri PresentationUrl { get; }

		public string SerialNumber { get; }

		public IList<IWebServiceIdentity> Services { get; }

		public override string ToString()
		{
			return "\"" + ModelName + "\" @ " + IpAddress;
		}

		/// <summary>
		/// Returns null when the element is missing or when building the Uri throws for any reason,
		/// such as a relative or malformed value.
		/// </summary>
		private static Uri TryReadUri(XElement element)
		{
			Uri result = null;
			try
			{
				result = element != null ? new Uri(element.Value) : null;
			}
			catch (Exception)
			{
				// ignored
			}

			return result;
		}
	}
}
