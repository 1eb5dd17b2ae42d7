using System.Xml;

namespace VelraBex.Common.Extensions
{
    public static class XmlExtensions
    {
        /// <summary>
        /// Writes the node's start tag with all its attributes (namespace declarations included),
        /// leaving the element open for the caller to fill and close.
        /// </summary>
        public static void WriteStartElementAndAttributes(this XmlNode node, XmlWriter writer)
        {
            writer.WriteStartElement(node.Prefix, node.LocalName, node.NamespaceURI);
            if (node.Attributes != null)
            {
                foreach (XmlAttribute attribute in node.Attributes)
                {
                    if (attribute.Prefix == "xmlns" || attribute.Name == "xmlns")
                    {
                        continue;
                    }

                    writer.WriteAttributeString(attribute.Prefix, attribute.LocalName, attribute.NamespaceURI, attribute.Value);
                }
            }
        }
    }
}
