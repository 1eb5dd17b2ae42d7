/*
 * Loads XML and selects elements by name and by attribute values. The path overload loads a file,
 * the document overload starts at the root, GetChildElements takes direct children with the given
 * name, and FilterElements narrows them to exact attribute matches. Nulls pass through, so a
 * missing file, document or parent yields null rather than an empty sequence. Filtering is
 * deferred until the result is enumerated.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace VelraBex.Common.Common.Utils
{
    public static class XmlHelper
    {
        public static XDocument LoadXmlFile(string document)
        {
            if (!File.Exists(document))
            {
                // A missing file gives null, not an exception; malformed XML still makes
                // XDocument.Load throw.
                return null;
            }

            return XDocument.Load(document);
        }

        public static IEnumerable<XElement> GetElementsFromDocument(string document, string elementName, Dictionary<string, string> attributes = null)
        {
            return GetElementsFromDocument(LoadXmlFile(document), elementName, attributes);
        }

        public static IEnumerable<XElement> GetElementsFromDocument(XDocument document, string elementName, Dictionary<string, string> attributes = null)
        {
            // Only direct children of the root are searched, not deeper descendants.
            return GetChildElements(document?.Root, elementName, attributes);
        }
        
        /// <summary>
        /// Returns given element child elements by specified name
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="elementName"></param>
        /// <param name="attributes"></param>
        /// <returns></returns>
        public static IEnumerable<XElement> GetChildElements(XElement parent, string elementName, Dictionary<string, string> attributes = null)
        {
            return FilterElements(parent?.Elements(elementName), attributes);
        }

        public static IEnumerable<XElement> FilterElements(IEnumerable<XElement> collection, Dictionary<string, string> attributes)
        {
            // With a null attribute map the collection is returned unfiltered, and a null
            // collection is returned as null.
            if(collection != null && attributes != null)
            {
                foreach (var attr in attributes)
                {
                    // Each pair adds its own Where, so an element must match every pair.
                    // {type:"a", id:"1"} keeps only elements with type="a" and id="1". An element
                    // lacking an attribute matches only a null expected value.
                    collection = collection.Where(element => element.Attribute(attr.Key)?.Value == attr.Value);
                }
            }

            return collection;
        }

        /// <summary>
        /// Returns attribute value from element with specified attribute name
        /// </summary>
        /// <param name="collection"></param>
        /// <param name="attribute"></param>
        /// <param name="skipEmpty"></param>
        /// <returns></returns>
        public static string[] GetAttributeValuesFromElements(IEnumerable<XElement> collection, string attribute, bool skipEmpty = true)
        {
            var values = new List<string>();

            // A null or empty attribute name yields an empty array without enumerating the
            // collection.
            if(!string.IsNullOrEmpty(attribute))
            {
                foreach (var element in collection)
                {
                    var attr = element.Attribute(attribute);
                    // With skipEmpty, elements lacking the attribute are left out. Without it they
                    // add null, giving one entry per element. An attribute with an empty value is
                    // always included.
                    if (attr != null || !skipEmpty)
                    {
                        values.Add(attr?.Value?.ToString());
                    }
                }
            }

            return values.ToArray();
        }
    }
}
