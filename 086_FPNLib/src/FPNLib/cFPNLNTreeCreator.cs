/*
 * Builds a tree of map nodes from an IED configuration document, running from the IED through its
 * logical devices and logical nodes, down to data objects, data attributes, sub data objects and
 * nested basic attributes. CreateTree walks from IED to LD to LN. GenerateLNChildIElemList
 * resolves an LN's type to its DO list, and GetDA expands a DO type into DA and SDO nodes. GetBDA
 * expands DA types into BDA nodes and keeps a path cache that stops type cycles. Each element path
 * is the parent's path plus '/name'. IEDXml must be assigned before any lookup, which CreateTree
 * and both Fill methods do.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FPNDataTypes;
using FPNLib.Extensions;

namespace FPNLib {
    internal class cFPNLNTreeCreator : cFPNTreeCreator {
        /// <summary>
        /// Shared by every nested GetBDA call on this instance; an entry lives only while its
        /// DAType is being expanded, so the list is empty between top-level calls.
        /// </summary>
        private readonly List<string> bdaDATypeCache = new List<string>();

        /// <summary>
        /// Create a LN's child using LNType identifier
        /// </summary>
        /// <param name="parentNode"></param>
        /// <param name="lnElem"></param>
        void GenerateLNChildIElemList(cFPNMapNode parentNode, XElement lnElem) {
            // A missing lnType becomes an empty string and is looked up like any other id.
            string lnType = lnElem.Attribute("lnType") != null ? lnElem.Attribute("lnType").Value : string.Empty;
            // The first LNodeType anywhere in the document whose id equals the LN's lnType
            // supplies the DO list; no match leaves the LN without new children.
            XElement parentLnElem = (from x in IEDXml.Descendants(cIedHelper.GetNameSpace(IEDXml) + "LNodeType") where x.Attribute("id").Value == lnType select x).FirstOrDefault();
            if (parentLnElem == null) {
                return;
            }
            // Only the direct DO children of the LNodeType are used.
            var lnChildList = parentLnElem.Elements(parentLnElem.Name.Namespace + "DO");
            if (lnChildList == null || lnChildList.Count() <= 0) {
                return;
            }

            // The list is replaced only once DOs are known to exist, so an LN with no type or no
            // DOs keeps whatever ChildNodes it already had.
            parentNode.ChildNodes = new List<cFPNMapNode>();
            foreach (XElement elem in lnChildList) {
                // The path is the LN path plus '/DOname'; the empty lnClass argument is not read
                // by GenerateLNChildNode.
                cFPNMapNode lnChildNode = GenerateLNChildNode(elem, parentNode.ElementPath, "");

                string doName = elem.Attribute("type") != null ? elem.Attribute("type").Value : string.Empty;
                // cdc and desc come first from the LN instance element's descendant with the same
                // name; only when that gives no non-empty value is the DOType's attribute looked
                // up through the cache.
                if (!AddAttribute(lnElem, "cdc", lnChildNode)) {
                    AddAttribute(FPNNodeType.DOType, "id", doName, "cdc", lnChildNode);
                }
                if (!AddAttribute(lnElem, "desc", lnChildNode)) {
                    AddAttribute(FPNNodeType.DOType, "id", doName, "desc", lnChildNode);
                }
                // GetDA adds to lnChildNode.ChildNodes, so the list must exist before the call.
                XElement doType = GetDoType(doName);
                if (doType != null) {
                    lnChildNode.ChildNodes = new List<cFPNMapNode>();
                    GetDA(new List<XElement> { doType }, lnChildNode);
                }
                parentNode.ChildNodes.Add(lnChildNode);
            }
        }

        /// <summary>
        /// Builds a DO node from the element's name, mapping flag and mapped path; no children are
        /// attached here.
        /// </summary>
        protected cFPNMapNode GenerateLNChildNode(XElement doElem, string parentPath, string lnClass) {
            cFPNMapNode retLnChildNode = new cFPNMapNode();

            retLnChildNode.Name = doElem.Attribute("name") != null ? doElem.Attribute("name").Value : string.Empty;
            retLnChildNode.NodeType = FPNNodeType.DO;
            retLnChildNode.ElementPath = parentPath + "/" + retLnChildNode.Name;
            // Convert.ToBoolean accepts only 'True' or 'False' text in any letter case and throws
            // FormatException for anything else.
            retLnChildNode.IsMapped = doElem.Attribute("isMapped") != null ? Convert.ToBoolean(doElem.Attribute("isMapped").Value) : false;
            retLnChildNode.MappedNodePath = doElem.Attribute("mappedElementPath") != null ? doElem.Attribute("mappedElementPath").Value : string.Empty;

            return retLnChildNode;
        }

        protected XElement GetDoType(string doName) {
            // Matches by DOType id across the whole document; the first match wins, and an unknown
            // id returns null.
            return (from x in IEDXml.Descendants(IEDXml.Root.Name.Namespace + "DOType") where x.Attribute("id").Value.Equals(doName) select x).FirstOrDefault();
        }

        /// <summary>
        /// Create the IED tree starting from IED element - complete design tree
        /// </summary>
        public cFPNMapNode CreateTree(XDocument sourceIEDXml) {
            cFPNMapNode retMapNode = null;

            // Assigning IEDXml also rebuilds the base class parser, so later attribute lookups
            // read this document.
            IEDXml = sourceIEDXml;

            cIedHelper iedParser = new cIedHelper(IEDXml);

            if (IEDXml != null) {
                //Get the IED
                XElement iedElem = iedParser.GetIedElement();

                // A null document, or one without an IED element, returns null instead of a node.
                if (iedElem != null) {
                    //create an IED FPN Node
                    retMapNode = GenerateIEDNode(iedElem);
                    retMapNode.ChildNodes = new List<cFPNMapNode>();

                    //Get Logical Device list
                    IEnumerable<XElement> ldList = cIedHelper.GetAllLogicalDevices(iedElem);

                    // Each LD becomes a child of the IED node in document order; an LD with no LNs
                    // is still added, with ChildNodes as GenerateLDNode left it.
                    if (ldList != null && ldList.Count() > 0) {
                        //Logical Device
                        //Iterate thru all LDs and create LD nodes - children of IED Node
                        foreach (XElement ld in ldList) {
                            // Get LD element object
                            // Create a LD FPN Node
                            cFPNMapNode ldNode = GenerateLDNode(ld);
                            IEnumerable<XElement> lnList = cIedHelper.GetAllLNsInLD(ld);

                            //Logical Nodes
                            if (lnList != null && lnList.Count() > 0) {
                                //process LN objects and add it to LD Node
                                GenerateLNNodeList(ldNode, lnList);
                            }

                            retMapNode.ChildNodes.Add(ldNode);
                        }
                    }
                }
            }
            return retMapNode;
        }

        /// <summary>
        /// Creates list of LN nodes with basic details and add each LN node to LD node
        /// </summary>
        /// <param name="parentNode">the parent node (LD) that shoudl have all nodes added</param>
        /// <param name="lnList">the raw LN (XElement) I need to be converted to LN nodes</param>
        private void GenerateLNNodeList(cFPNMapNode parentNode, IEnumerable<XElement> lnList) {
            //initialize LocalLNodeList List
            parentNode.ChildNodes = new List<cFPNMapNode>();

            // Each LN node gets its desc and lnClass attributes, then its DOs, before it is
            // attached to the LD.
            foreach (XElement elem in lnList) {
                cFPNMapNode lnNode = GenerateLNNode(elem);
                //Get LN Childs
                GenerateLNChildIElemList(lnNode, elem);


                //make children become part of LN node
                parentNode.ChildNodes.Add(lnNode);
            }
        }

        /// <summary>
        /// doiNode.ChildNodes must already be a list because nodes are added to it without creating
        /// it.
        /// </summary>
        protected void GetDA(List<XElement> doTypeList, cFPNMapNode doiNode) {
            if (doTypeList == null || doTypeList.Count() <= 0) {
                return;
            }
            foreach (XElement doType in doTypeList) {
                // SDO can be directly under DA and does not have DAType
                foreach (XElement elem in doType.Elements()) {
                    // A DA inherits doiNode's mapped flag and, when it names a type, is expanded
                    // through GetBDA into basic attributes.
                    if (elem.Name.LocalName == "DA") {
                        string id = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
                        cFPNMapNode daNode = CreateDANode(elem, doiNode.ElementPath, doiNode.IsMapped);
                        doiNode.ChildNodes.Add(daNode);

                        if (!string.IsNullOrEmpty(id)) {
                            GetBDA(new List<string> { id }, daNode);
                        }
                    } else if (elem.Name.LocalName == "SDO") {
                        string id = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
                        // An SDO without a type is skipped entirely and no node is created for it.
                        if (string.IsNullOrEmpty(id)) {
                            continue;
                        }
                        // The SDO's type is looked up as a DOType; when none exists the SDO is
                        // still added, as a leaf.
                        XElement tempSDOType = (from x in IEDXml.Descendants(IEDXml.Root.Name.Namespace + "DOType") where x.Attribute("id").Value == elem.Attribute("type").Value select x).FirstOrDefault();

                        // For an SDO, CreateDANode reads the element's own isMapped attribute, so
                        // the false passed here has no effect.
                        cFPNMapNode sdoNode = CreateDANode(elem, doiNode.ElementPath, false);
                        AddAttribute(FPNNodeType.DOType, "id", id, "cdc", sdoNode);
                        AddAttribute(FPNNodeType.DOType, "id", id, "desc", sdoNode);

                        doiNode.ChildNodes.Add(sdoNode);
                        if (tempSDOType != null) {
                            sdoNode.ChildNodes = new List<cFPNMapNode>();
                            // Each nested SDO adds one recursion level, and paths continue from
                            // the SDO's own path.
                            GetDA(new List<XElement> { tempSDOType }, sdoNode);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sets the document, which resets the parser, then expands a single DO type into doiNode
        /// as GetDA does during CreateTree.
        /// </summary>
        public void FillDoiChildNodes(XDocument doc, XElement doType, cFPNMapNode doiNode) {
            IEDXml = doc;
            GetDA(new List<XElement>() { doType }, doiNode);
        }

        /// <summary>
        /// Sets the document and fills one LN node with its DOs, replacing its ChildNodes when the
        /// LN's type has any DOs.
        /// </summary>
        public void FillLNChildNodes(XDocument doc, XElement lnElem, cFPNMapNode lnNode) {
            IEDXml = doc;
            GenerateLNChildIElemList(lnNode, lnElem);
        }

        protected void GetBDA(List<string> daTypeNameList, cFPNMapNode daiNode) {
            // The cache holds the DATypes on the current recursion path, so it stops
            // recursion between DATypes.
            foreach (string daTypeName in daTypeNameList) {
                // An unknown DAType name is skipped and leaves daiNode's ChildNodes unchanged.
                XElement tempDAType = (from x in IEDXml.Descendants(IEDXml.Root.Name.Namespace + "DAType") where x.Attribute("id").Value == daTypeName select x).FirstOrDefault();

                if (tempDAType == null) {
                    continue;
                }
                IEnumerable<XElement> bdaList = tempDAType.Elements(tempDAType.Name.Namespace + "BDA");
                // A DAType without BDAs is a leaf type; skipping it leaves daiNode untouched.
                if (bdaList == null || bdaList.Count() <= 0) {
                    continue;
                }
                daiNode.ChildNodes = new List<cFPNMapNode>();
                // Pushed before the BDAs are walked and popped in finally. Example: DAType A has a
                // BDA of type B, whose own BDA is typed A. A is pushed, then B is expanded and
                // pushed, and B's A-typed BDA stays a leaf. B and A are then popped, which leaves
                // the cache empty.
                bdaDATypeCache.Add(daTypeName);
                try {
                    foreach (XElement bda in bdaList) {
                        string id = bda.Attribute("type") == null ? null : bda.Attribute("type").Value;

                        // Each BDA inherits the mapped flag of its owner, so one mapped DA marks
                        // its whole basic attribute subtree as mapped.
                        cFPNMapNode bdaNode = CreateDANode(bda, daiNode.ElementPath, daiNode.IsMapped);
                        daiNode.ChildNodes.Add(bdaNode);

                        // Example: a BDA of type "T1" inside DAType "T1" is not expanded again.
                        if (!string.IsNullOrEmpty(id) && id != null && !bdaDATypeCache.Contains(bda.Attribute("type").Value)) {
                            bdaNode.ChildNodes = new List<cFPNMapNode>();
                            GetBDA(new List<string> { id }, bdaNode);
                        }
                    }
                } finally {
                    bdaDATypeCache.Remove(daTypeName);
                }
            }
        }


        /// <summary>
        /// The node type comes from comparing the element's local name with each enum value's
        /// description. DA and BDA take the parent's mapped flag, SDO reads its own isMapped
        /// attribute, and any other name leaves NodeType unset.
        /// </summary>
        protected static cFPNMapNode CreateDANode(XElement daElement, string parentPath, bool isParentMapped) {
            cFPNMapNode daNode = new cFPNMapNode();

            // The element must carry a name attribute, which feeds both Name and ElementPath.
            daNode.Name = daElement.Attribute("name").Value;

            if (daElement.Name.LocalName == FPNNodeType.DA.GetDescription()) {
                daNode.NodeType = FPNNodeType.DA;
                //isMapped is true if the first DA parent is mapped (has a target)
                daNode.IsMapped = isParentMapped;
            } else if (daElement.Name.LocalName == FPNNodeType.BDA.GetDescription()) {
                daNode.NodeType = FPNNodeType.BDA;
                //isMapped is true if the first DA parent is mapped (has a target)
                daNode.IsMapped = isParentMapped;
            } else if (daElement.Name.LocalName == FPNNodeType.SDO.GetDescription()) {
                daNode.NodeType = FPNNodeType.SDO;
                daNode.IsMapped = daElement.Attribute("isMapped") != null ? Convert.ToBoolean(daElement.Attribute("isMapped").Value) : false;
            }

            // Example: parentPath 'P' and name 'stVal' give 'P/stVal'; an empty parentPath gives
            // '/stVal'.
            daNode.ElementPath = parentPath + "/" + daElement.Attribute("name").Value;

            return daNode;
        }

        /// <summary>
        /// Builds the root node; it gets no ElementPath, and desc becomes its only attribute when
        /// present.
        /// </summary>
        public static cFPNMapNode GenerateIEDNode(XElement ideElem) {
            cFPNMapNode retIedNode = new cFPNMapNode();
            retIedNode.Name = ideElem.Attribute("name") != null ? ideElem.Attribute("name").Value : string.Empty;
            retIedNode.NodeType = FPNNodeType.IED;
            if (ideElem.Attribute("desc") != null) {
                retIedNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                retIedNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>("desc", ideElem.Attribute("desc").Value));
            }
            return retIedNode;
        }

        /// <summary>
        /// The name comes from the helper; the mapping flag and mapped path come from the isMapped
        /// and mappedElementPath attributes and default to false and empty.
        /// </summary>
        protected virtual cFPNMapNode GenerateLDNode(XElement ldElem) {
            return new cFPNMapNode() {
                Name = cIedHelper.GetLDeviceName(ldElem),
                NodeType = FPNNodeType.LD,
                IsMapped = ldElem.Attribute("isMapped") != null ? Convert.ToBoolean(ldElem.Attribute("isMapped").Value) : false,
                MappedNodePath = ldElem.Attribute("mappedElementPath") != null ? ldElem.Attribute("mappedElementPath").Value : string.Empty
            };
        }


        #region Node AddChildNodeList

        /// <summary>
        /// The name and path come from the helper, then desc and lnClass are added as attributes in
        /// that order.
        /// </summary>
        protected virtual cFPNMapNode GenerateLNNode(XElement elem) {
            return AddLNAttribute(new cFPNMapNode() {
                Name = cIedHelper.GetLNodeName(elem),
                NodeType = FPNNodeType.LN,
                ElementPath = cIedHelper.GetLNodePath(elem),
                IsMapped = elem.Attribute("isMapped") != null ? Convert.ToBoolean(elem.Attribute("isMapped").Value) : false, MappedNodePath = elem.Attribute("mappedElementPath") != null ? elem.Attribute("mappedElementPath").Value : string.Empty
            }, elem);
        }

        #endregion

        #region Attribute Helper
        /// <summary>
        /// Looks up the attribute on the DOType whose identifier matches, through the base class
        /// cache. A default pair means not found and nothing is added; otherwise the pair is
        /// appended, so a second call appends it a second time.
        /// </summary>
        protected void AddAttribute(FPNNodeType nodeType, string nodeIdentifier, string identifierValue, string attributeName, cFPNMapNode parentNode) {
            KeyValuePair<string, string> attribute = GetAttribute(nodeType, nodeIdentifier, identifierValue, attributeName);
            if (!attribute.Equals(new KeyValuePair<string, string>())) {
                if (parentNode.Attributes == null) {
                    parentNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                }
                parentNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>(attribute.Key, attribute.Value));
            }
        }
        /// <summary>
        /// Adds attribute to the specified node seaching the specified attribute in children nodes recursively
        /// </summary>
        /// <param name="lnElem"></param>
        /// <param name="attrib"></param>
        /// <param name="doNode"></param>
        protected bool AddAttribute(XElement lnElem, string attrib, cFPNMapNode doNode) {
            // Takes the first descendant at any depth under the LN element whose name equals the
            // DO node's name.
            XElement doElem = lnElem.Descendants().Where(x => x.Attribute("name") != null && x.Attribute("name").Value.Equals(doNode.Name)).FirstOrDefault();
            if (doElem != null) {
                if (doElem.Attribute(attrib) != null) {
                    if (doNode.Attributes == null) {
                        doNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                    }
                    string value = doElem.Attribute(attrib).Value;
                    // An empty value counts as absent, so the caller falls back to the DOType,
                    // though the Attributes list may already have been created.
                    if (!string.IsNullOrEmpty(value)) {
                        doNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>(attrib, value));
                        return true;
                    }
                }
            }

            return false;
        }


        /// <summary>
        /// desc creates a new Attributes list, replacing any existing one; lnClass then appends to
        /// that list or creates one.
        /// </summary>
        protected static cFPNMapNode AddLNAttribute(cFPNMapNode lnNode, XElement elem) {
            if (elem.Attribute("desc") != null) {
                lnNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                lnNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>("desc", elem.Attribute("desc").Value));
            }
            if (elem.Attribute("lnClass") != null) {
                if (lnNode.Attributes == null) {
                    lnNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                }
                lnNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>("lnClass", elem.Attribute("lnClass").Value));
            }
            return lnNode;
        }
        /// <summary>
        /// Works like the desc part of AddLNAttribute, for an LD node.
        /// </summary>
        protected static cFPNMapNode AddLDAttribute(cFPNMapNode ldNode, XElement ldElem) {
            if (ldElem.Attribute("desc") != null) {
                ldNode.Attributes = new List<System.Collections.Generic.KeyValuePair<string, string>>();
                ldNode.Attributes.Add(new System.Collections.Generic.KeyValuePair<string, string>("desc", ldElem.Attribute("desc").Value));
            }
            return ldNode;
        }

        #endregion


    }
}
