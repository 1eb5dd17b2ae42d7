/*
 * Gathers every xmlns declaration in a document by walking the tree depth-first from the root,
 * visiting parents before their children.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace VelraBex.Services.DPWS.Utils
{
    internal static class NamespacesHelper
    {
        public static XAttribute[] CollectNamespaces(XDocument document)
        {
            List<XAttribute> attributes = new List<XAttribute>();
            CollectNamespaces(document.Root, attributes);

            return attributes.ToArray();
        }

        private static void CollectNamespaces(XElement element, ICollection<XAttribute> attributes)
        {
            // Declarations are added as they are found, so a prefix declared again on a nested
            // element appears more than once.
            foreach (XAttribute attribute in element.Attributes().Where(attribute => attribute.IsNamespaceDeclaration))
            {
                attributes.Add(attribute);
            }

            foreach (XElement child in element.Elements())
            {
                CollectNamespaces(child, attributes);
            }
        }
    }
}
