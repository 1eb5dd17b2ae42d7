/*
 * Turns discovery boundaries into the text placed in the probe template: a space-separated scope
 * list, xmlns declarations for the type namespaces, and the prefixed type names that use them.
 */
using System.Linq;
using System.Text;

using VelraBex.Infrastructure.Domain.DPWS;

namespace VelraBex.Services.DPWS.Utils
{
    internal static class DiscoveryBoundariesExtensions
    {
        private const string Prefix = "dp";

        public static string ToScopes(this IDiscoveryBoundaries boundaries)
        {
            StringBuilder builder = new StringBuilder();
            foreach (string scope in boundaries.Scopes)
            {
                builder.Append(scope + " ");
            }

            // Trim drops the trailing space. With no scopes the result is an empty string.
            return builder.ToString().Trim();
        }

        public static string ToTypeNamespaces(this IDiscoveryBoundaries boundaries)
        {
            int index = 0;
            StringBuilder builder = new StringBuilder();

            // Both type methods sort by Name and count from 0, so their prefixes agree. For
            // example, type B in namespace b and type A in namespace a give xmlns:dp0="a"
            // xmlns:dp1="b" and dp0:A dp1:B.
            foreach (ITypeDefinition def in boundaries.Types.OrderBy(def => def.Name))
            {
                builder.Append($"xmlns:{Prefix}{index}=\"{def.Namespace}\" ");
                index++;
            }

            return builder.ToString().Trim();
        }

        public static string ToTypeValues(this IDiscoveryBoundaries boundaries)
        {
            int index = 0;
            StringBuilder builder = new StringBuilder();

            foreach (ITypeDefinition def in boundaries.Types.OrderBy(def => def.Name))
            {
                builder.Append($"{Prefix}{index}:{def.Name} ");
                index++;
            }

            return builder.ToString().Trim();
        }
    }
}
