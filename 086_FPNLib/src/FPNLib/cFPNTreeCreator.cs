/*
 * Base for the tree builders. It holds the source document, a parser built from that document, and
 * a cache of data type attributes. Setting IEDXml replaces the parser. GetAttribute answers from
 * the cache first, asks the parser only on a miss, and caches any hit. The cache is not cleared
 * when the document changes, so values found in one document are returned for the same keys in the
 * next.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FPNDataTypes;

namespace FPNLib {
    internal class cFPNTreeCreator {
        /// <summary>
        /// Each entry is keyed by node type, identifier value and attribute name; the name of the
        /// identifier attribute is not part of the key.
        /// </summary>
        private List<cFPNTuple<FPNNodeType, string, string, string>> attributeCache;

        public string TreeName { get; set; }

        protected cIedHelper fpnParser;

        private XDocument iedXML;

        protected XDocument IEDXml {
            get {
                return iedXML;
            }
            set {
                iedXML = value;
                fpnParser = new cIedHelper(value);
            }
        }




        /// <summary>
        /// Creates the parser on first use if IEDXml was never assigned.
        /// </summary>
        private cIedHelper FPNParser {
            get {
                if (fpnParser == null) {
                    fpnParser = new cIedHelper(IEDXml);
                }

                return fpnParser;
            }
        }

        public cFPNTreeCreator() {
            attributeCache = new List<cFPNTuple<FPNNodeType, string, string, string>>();
        }

        #region Attribute Helpers

        protected KeyValuePair<string, string> GetAttributeFromCache(FPNNodeType nodeType, string nodeName, string attributeName) {
            var attribute = (from x in attributeCache where x.Key1 == nodeType && x.Key2 == nodeName && x.Key3 == attributeName select x).FirstOrDefault();
            if (attribute != null) {
                return new KeyValuePair<string, string>(attribute.Key3, attribute.Value);
            }
            return new KeyValuePair<string, string>();
        }

        protected void CacheAttribute(FPNNodeType nodeType, string nodeName, string attributeName, string attributevalue) {
            // Keeps the first value stored for a key and ignores later ones.
            if (attributeCache.Exists(x => x.Key1 == nodeType && x.Key2 == nodeName && x.Key3 == attributeName)) {
                return;
            }
            attributeCache.Add(new cFPNTuple<FPNNodeType, string, string, string>() { Key1 = nodeType, Key2 = nodeName, Key3 = attributeName, Value = attributevalue });
        }

        protected KeyValuePair<string, string> GetAttribute(FPNNodeType nodeType, string nodeIdentifier, string identifierValue, string attributeName) {
            KeyValuePair<string, string> attribute = new KeyValuePair<string, string>();
            attribute = GetAttributeFromCache(nodeType, identifierValue, attributeName);

            // A default pair from the cache means a miss; misses from the parser are not cached,
            // so they are looked up again on every call.
            if (attribute.Equals(new KeyValuePair<string, string>())) {
                attribute = FPNParser.GetAttributeOfDataType(nodeType, nodeIdentifier, identifierValue, attributeName);

                if (!attribute.Equals(new KeyValuePair<string, string>())) {
                    CacheAttribute(nodeType, identifierValue, attributeName, attribute.Value);
                }
            }
            return attribute;
        }
        #endregion
    }
}
