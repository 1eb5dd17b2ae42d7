/*
 * Holds the default discovery limits: a timeout of 5000 and a single scope, plus three device type
 * definitions. The getter-only collections can still be changed by callers.
 */
using System.Collections.Generic;
using VelraBex.Infrastructure.Domain.DPWS;

namespace VelraBex.Services.DPWS.Domain
{
	public sealed class DiscoveryBoundaries : IDiscoveryBoundaries
	{
		public DiscoveryBoundaries()
		{
			Timeout = 5000;
			Scopes = new List<string>(new[] { "http://www.vendor.example/CyberSecurity/Scope" });
			Types = new List<ITypeDefinition>
			{
				new TypeDefinition("http://schemas.xmlsoap.org/ws/2006/02/devprof",
					"Device"),
				new TypeDefinition("http://www.vendor.example/CyberSecurity",
					"SecurityBrick"),
				new TypeDefinition("http://www.vendor.example/CyberSecurity",
					"P5")
			};
		}

		public ICollection<string> Scopes { get; }

		public int Timeout { get; set; }

		public ICollection<ITypeDefinition> Types { get; }
	}
}
