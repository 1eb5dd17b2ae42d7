using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using VelraBex.Infrastructure.Domain.DPWS;
using VelraBex.Services.DPWS.Utils;

namespace VelraBex.Services.DPWS.Domain
{
	public class DiscoveredDeviceIdentity : IDiscoveredDeviceIdentity
	{
		/// <summary>
		/// Initializes identity based on soapMessage extracted from network listener.
		/// </summary>
		/// <param name="soapMessage">Discovered device's message received in reply of probe message</param>
		internal DiscoveredDeviceIdentity(string soapMessage)
		{
			// The First calls below throw when Body, Address, XAddrs, Types or MetadataVersion is
			// absent. Only Scopes may be missing.
			XDocument xdoc = XDocument.Parse(soapMessage);

			XNamespace nsEnvelope = "http://www.w3.org/2003/05/soap-envelope";
			XNamespace nsDiscovery = "http://schemas.xmlsoap.org/ws/2005/04/discovery";
			XNamespace nsAddressing = "http://schemas.xmlsoap.org/ws/2004/08/addressing";

			//Body of incoming managed datagram, containg all relevant device properties/attributes
			XElement bodyTag = xdoc.Descendants(nsEnvelope + "Body").First();

			//only once in envelope
			XElement elementAddress = bodyTag.Descendants(nsAddressing + "Address").First();
			//only once in envelope
			XElement elementXAddrs = bodyTag.Descendants(nsDiscovery + "XAddrs").First();
			//only once in envelope
			XElement elementTypes = bodyTag.Descendants(nsDiscovery + "Types").First();
			//not always available
			XElement elementScopes = bodyTag.Descendants(nsDiscovery + "Scopes").FirstOrDefault();
			//only once in envelope
			XElement elementMetadataVersion = bodyTag.Descendants(nsDiscovery + "MetadataVersion").First();

			//wsdl, xml_schemas etc.
			XAttribute[] namespaces = NamespacesHelper.CollectNamespaces(xdoc);

			//extract calculated values from raw elements
			string sFirstXAddr = elementXAddrs.Value.Split((char[])null, StringSplitOptions.RemoveEmptyEntries)[0];
			string sOriginatingXAddr = sFirstXAddr.Substring(0, sFirstXAddr.LastIndexOf("/", StringComparison.Ordinal));
			// The GUID is the text after the last colon, so "urn:uuid:1234-…" gives "1234-…".
			// Guid.Parse throws if that text is not a GUID.
			string sGUID = elementAddress.Value.Substring(elementAddress.Value.LastIndexOf(":", StringComparison.Ordinal) + 1);
			// Types are separated by single spaces, and each must be "prefix:name".
			string[] sTypes = elementTypes.Value.Split(" ".ToCharArray());

			//map to class objects
			DeviceId = Guid.Parse(sGUID);
			EndPoint = new Uri(sOriginatingXAddr);
			Scopes = elementScopes != null ? new List<string>(elementScopes.Value.Split(" ".ToCharArray())) : new List<string>();
			MetadataVersion = int.Parse(elementMetadataVersion.Value);
			Types = new List<ITypeDefinition>();

			foreach (string type in sTypes)
			{
				//extract qualified namespace from array
				string[] pair = type.Split(":".ToCharArray());
				// Single throws when the prefix is declared zero times or more than once among the
				// collected namespaces.
				string ct = namespaces.Single(attribute => attribute.Name.LocalName == pair[0]).Value;

				Types.Add(new TypeDefinition(ct, pair[1]));
			}
		}

		/// <summary>
		/// Initializes identity based on discovered ID.
		/// </summary>
		/// <param name="identity">Discovered device's identity</param>
		internal DiscoveredDeviceIdentity(IDiscoveredDeviceIdentity identity)
		{
			DeviceId = identity.DeviceId;
			EndPoint = identity.EndPoint;
			// The lists are copied, so changes here are not seen by the source identity.
			Scopes = new List<string>(identity.Scopes);
			MetadataVersion = identity.MetadataVersion;
			Types = new List<ITypeDefinition>(identity.Types);
		}

		/// <summary>
		/// Initializes identity based on device's known endpoint.
		/// </summary>
		/// <param name="endPoint">Device's endpoint</param>
		internal DiscoveredDeviceIdentity(Uri endPoint)
		{
			// Only the endpoint is set. DeviceId is Guid.Empty, and Scopes and Types are null.
			EndPoint = endPoint;
		}

		public Guid DeviceId { get; }

		public Uri EndPoint { get; }

		public int MetadataVersion { get; }

		public IList<string> Scopes { get; }

		public IList<ITypeDefinition> Types { get; }

		public bool Equals(IDiscoveredDeviceIdentity other)
		{
			// Identity is decided by DeviceId alone, which matches GetHashCode below.
			return (other != null) && (ReferenceEquals(this, other) || DeviceId.Equals(other.DeviceId));
		}

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(null, obj))
			{
				return false;
			}

			if (ReferenceEquals(this, obj))
			{
				return true;
			}

			// Only DiscoveryBoundaries-derived identities compare equal here, even though
			// Equals(IDiscoveredDeviceIdentity) accepts any implementation.
			return obj is DiscoveredDeviceIdentity && Equals((IDiscoveredDeviceIdentity)obj);
		}

		public override int GetHashCode()
		{
			return DeviceId.GetHashCode();
		}
	}
}
