/*
 * Holds a namespace and local name pair; the constructor takes the namespace first.
 */
using VelraBex.Infrastructure.Domain.DPWS;

namespace VelraBex.Services.DPWS.Domain
{
	public sealed class TypeDefinition : ITypeDefinition
	{
		public TypeDefinition(string ns, string name)
		{
			Name = name;
			Namespace = ns;
		}

		public string Name { get; set; }

		public string Namespace { get; set; }
	}
}
