using System;
using System.Linq;
using System.Xml.Linq;
using FPNLib.Extensions;
using FPNLib.Exceptions;

namespace FPNLib
{
    /// <summary>
    /// Responsible for unmapping data items from the physical to virtual object
    /// </summary>
    internal class cFPNUnMapper
    {
        /// <summary>
        /// Reference to the current instance of core data parser instance
        /// </summary>
        protected cFPNData fpnData;

        /// <summary>
        /// Initializes the Unmapper object
        /// </summary>
        /// <param name="fpnData">Instance reference of core data parser</param>
        public cFPNUnMapper(cFPNData fpnData)
        {
            this.fpnData = fpnData;
        }

        /// <summary>
        /// Unmaps the data from physical to virtual
        /// </summary>
        /// <param name="nodePath">Path of the element to unmap</param>
        /// <param name="nodeType">Type of the element to unmap</param>
        public void UnMap(string nodePath, FPNDataTypes.FPNNodeType nodeType)
        { 
            // Both documents are searched with the same path and node type, so the path must
            // resolve in the output and in the virtual file alike.
            var outParser = new cIedHelper(fpnData.OutXMLObj);
            var virtParser = new cIedHelper(fpnData.VirtXMLObj);

            var outElem = GetNodeToUnmap(nodePath, nodeType, outParser);
            var virtElem = GetNodeToUnmap(nodePath, nodeType, virtParser);

            // A copy of the virtual element is cleaned before it may be moved into the output below,
            // so no mapping markers travel with it and the virtual file keeps its own.
            if (virtElem != null)
            {
                virtElem = new XElement(virtElem);
                // The output namespace is read lazily once and cached on the shared data object;
                // UNMapGoose also relies on it being set.
                if (fpnData.OutIEDNameSpace == null)
                {
                    fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
                }
                //removes the private elements indicating that the node is mapped from physical.
                virtElem.DescendantsAndSelf().Elements(fpnData.OutIEDNameSpace + "Private").Remove();
            }

            // A path that does not resolve in the output is an error, even when it exists in the
            // virtual file.
            if (outElem != null)
            {
                //if the node is directly mapped, remove that node and restore back the node with from virtual
                if (outElem.Attribute("isMapped") != null && outElem.Attribute("isMapped").Value.Equals("true"))
                {
                    // The attributes and children are cleared before the parent walk, so the
                    // element's own content no longer counts as mapped when the ancestors are
                    // checked.
                    outElem.RemoveAll();
                    // This must run while the element is still attached to the tree, because the
                    // walk starts from its parent.
                    UnMapIsChildrenMappedStatus(outElem);
                    if (virtElem != null)
                    {
                        // The virtual node takes the place of the mapped node, which restores the
                        // original content in the output.
                        outElem.ReplaceWith(virtElem);
                    }
                    else
                    {
                        // With no virtual counterpart, the node is simply dropped from the output.
                        outElem.Remove();
                    }
                }
                else if (outElem.Attribute("isChildrenMapped") != null && outElem.Attribute("isChildrenMapped").Value.Equals("true"))
                {
                    //iterate the child nodes to unmap the group network.
                    foreach (XElement item in outElem.Descendants())
                    {
                        // Only descendants flagged as mapped carry a GOOSE name reference to
                        // restore; each one must have a currentElementPath attribute.
                        if (item.Attribute("isMapped") != null && item.Attribute("isMapped").Value.Equals("true"))
                        {
                            // The names must be restored before the subtree is cleared below,
                            // since they are read from the subtree's private elements.
                            UNMapGoose(item, item.Attribute("currentElementPath").Value, outParser);
                        }
                    }

                    //if the node is not directly mapped, just unmap the current node alone.
                    outElem.RemoveAll();
                    UnMapIsChildrenMappedStatus(outElem);
                    if (virtElem != null)
                    {
                        outElem.ReplaceWith(virtElem);
                    }
                    else
                    {
                        outElem.Remove();
                    }
                }
                else
                {
                    // An element with neither flag set to "true" is rejected, so unmapping a node
                    // twice throws.
                    throw new cFPNUnMapException("The selected item is not mapped.");
                }
            }
            else
            {
                // An unknown node type has already thrown in GetNodeToUnmap; this error covers a
                // path that was not found.
                throw new cFPNElementPathException("Invalid element path.");
            }
        }

        /// <summary>
        /// Restores the original short names inside the IED-wide name list for one mapped item,
        /// selected by the bindable type of its LN.
        /// </summary>
        private void UNMapGoose(XElement outElem, string nodePath, cIedHelper outParser )
        {
            // The path is expected to be LD/LN/DO with at least three segments, for example
            // "LD0/LLN0:/Ind1" gives ld "LD0", ln "LLN0", do "Ind1".
            string[] refPath = nodePath.Split('/');
            string ldName = refPath[0];
            string lnName = refPath[1].Replace(":", "");
            string doName = refPath[2];

            string gooseType = string.Empty;

            var currentLN = outElem;
            // A non-LN element is taken to sit directly under its LN, so the bindable-type marker
            // is looked up one level up.
            if (outElem.Name != "LN")
            {
                currentLN = outElem.Parent;
            }

            XElement typeElem = currentLN.Descendants(fpnData.OutIEDNameSpace + "Private")
                    .Where(x => x.Attribute("type").Value == "FennoZa-BindableType").FirstOrDefault();

            if (typeElem != null)
            {
                gooseType = typeElem.Value;
            }

            XElement nameAttribute = null;
            // "Ind" is the default prefix; only the ANI type changes it to "AnIn".
            string referenceType = "Ind";

            // For any other or missing type no name list is chosen, and the method leaves
            // everything unchanged.
            switch (gooseType)
            {
                case "VI":
                    nameAttribute = outParser.GetIedElement().Descendants(fpnData.OutIEDNameSpace + "Private")
                                .Where(x => x.Attribute("type").Value == "VIP-Name").FirstOrDefault();
                    break;
                case "OrdRun":
                    nameAttribute = outParser.GetIedElement().Descendants(fpnData.OutIEDNameSpace + "Private")
                                .Where(x => x.Attribute("type").Value == "OrdRun-Name").FirstOrDefault();
                    break;
                case "ANI":
                    nameAttribute = outParser.GetIedElement().Descendants(fpnData.OutIEDNameSpace + "Private")
                                .Where(x => x.Attribute("type").Value == "AnIn-Name").FirstOrDefault();
                    referenceType = "AnIn";
                    break;
            }

            if (nameAttribute != null)
            {
                string[] valueSplit = nameAttribute.Value.Split(',');
                XElement doiPrivateElem = outElem.Descendants(fpnData.OutIEDNameSpace + "Private").FirstOrDefault();

                if (doiPrivateElem != null)
                {
                    XNamespace fennozaNameSpace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
                    
                    XElement originalPNElem = doiPrivateElem.Elements(fennozaNameSpace + "OriginalPN").FirstOrDefault();

                    // Only names whose recorded original starts with the type's prefix are
                    // restored; this expects an OriginalPN element with an oriName attribute.
                    if (originalPNElem.Attribute("oriName").Value.StartsWith(referenceType))
                    {
                        // The loop stops before the last entry, so the final comma-separated item
                        // is never rewritten.
                        for (int i = 0; i < valueSplit.Length - 1; i++)
                        {
                            string[] FQN = valueSplit[i].Trim().Split('.');

                            // An entry matches only when it has exactly four dot-separated parts
                            // and its LD, LN and DO equal this item's path, for example
                            // "LD0.LLN0.Ind1.stVal".
                            if (FQN.Count() == 4 && FQN[0] == ldName &&
                                FQN[1] == lnName && FQN[2] == doName)
                            {
                                string value = MyExtensions.UnMapFullyQualifiedName(valueSplit[i], originalPNElem.Attribute("oriName").Value, FQN[3]);
                                valueSplit[i] = value;
                            }
                        }

                        // The list is written back comma-joined; the whitespace trimmed for the
                        // comparison stays in the entries that were not changed.
                        nameAttribute.SetValue(ConvertStringArrayToStringJoin(valueSplit));
                    }            
                }
            }
        }

        private static string ConvertStringArrayToStringJoin(string[] array)
        {
            // Use string Join to concatenate the string elements.
            return string.Join(",", array);
        }

        /// <summary>
        /// Gets the node to unmap based on node type
        /// </summary>
        /// <param name="nodePath">Path of the element to unmap</param>
        /// <param name="nodeType">Type of the element to unmap</param>
        /// <param name="parser">Reference to the xml object</param>
        /// <returns>Xelement to be unmapped</returns>
        private static XElement GetNodeToUnmap(string nodePath, FPNDataTypes.FPNNodeType nodeType, cIedHelper parser)
        { 
            XElement elem = null;
            // SDI paths use the general path lookup; LD and any other type are not accepted.
            if (nodeType == FPNDataTypes.FPNNodeType.LN)
            {
                elem = parser.GetLNFromPath(nodePath);
            }
            else if (nodeType == FPNDataTypes.FPNNodeType.DOI)
            {
                elem = parser.GetDOIFromPath(nodePath);
            }
            else if (nodeType == FPNDataTypes.FPNNodeType.SDI)
            {
                elem = parser.GetElementFromPath(nodePath);
            }
            else
            {
                throw new cFPNUnMapException("Invalid type selected for mapping.");
            }

            return elem;
        }

        /// <summary>
        /// Removes the added attribute (isChildrenMapped) during the unmap operation from the current node till the LD node level
        /// </summary>
        /// <param name="outElem">Xelement to unmap</param>
        protected static void UnMapIsChildrenMappedStatus(XElement outElem)
        {
            // The walk climbs until it reaches an LD ancestor and assumes one exists, because a
            // missing LD would end in a null parent.
            bool isLDFound = true;
            var parentElem = outElem.Parent;
            while (isLDFound)
            {
                // Each level drops its isChildrenMapped flag only once nothing below it is still
                // marked isMapped.
                if (parentElem.Name.LocalName.Equals(FPNDataTypes.FPNNodeType.DOI.GetDescription()))
                {
                    UnMapDoiIsChildrenMappingStatus(parentElem);
                }
                if (parentElem.Name.LocalName.Equals(FPNDataTypes.FPNNodeType.LN.GetDescription()))
                {
                    UnMapLNIsChildrenMappingStatus(parentElem);
                }
                if (parentElem.Name.LocalName == FPNDataTypes.FPNNodeType.LD.GetDescription())
                {
                    UnmapLDChildrenMappingStatus(parentElem);
                    isLDFound = false;
                }

                parentElem = parentElem.Parent;
            }
        }

        /// <summary>
        /// Removes the "IsChildrenMapped" status attribute on DOI level when all it child elements are unmapped
        /// </summary>
        /// <param name="doiElem">Xelement on the DOI level</param>
        private static void UnMapDoiIsChildrenMappingStatus(XElement doiElem)
        {
            // Only SDI descendants count here, so the flag stays while any SDI below the DOI is
            // still mapped.
            bool doiHasMappedStatus = doiElem.Descendants(doiElem.Name.Namespace + "SDI").Any(x => x.Attribute("isMapped") != null && x.Attribute("isMapped").Value.Equals("true"));
            if (!doiHasMappedStatus )
            {
                if( doiElem.Attribute("isChildrenMapped") != null)
					doiElem.Attribute("isChildrenMapped").Remove();
            }
        }

        /// <summary>
        /// Removes the "IsChildrenMapped" status attribute on LN level when all it child elements are unmapped
        /// </summary>
        /// <param name="lnElem">Xelement on the LN level</param>
        private static void UnMapLNIsChildrenMappingStatus(XElement lnElem)
        {
            bool lnHasMappedStatus = lnElem.Descendants().Any(x => x.Attribute("isMapped") != null && x.Attribute("isMapped").Value.Equals("true"));
            if (!lnHasMappedStatus)
            {
                if (lnElem.Attribute("isChildrenMapped") != null)
					lnElem.Attribute("isChildrenMapped").Remove();
            }
        }

        /// <summary>
        /// Removes the "IsChildrenMapped" status attribute on LD level when all it child elements are unmapped
        /// </summary>
        /// <param name="ldElem">Xelement on the LD level</param>
        private static void UnmapLDChildrenMappingStatus(XElement ldElem)
        {
            // Both LN and LN0 count; DOIs and SDIs are looked up under those LNs and not directly
            // under the LD.
            var childLN = ldElem.Descendants(ldElem.Name.Namespace + "LN").Concat(ldElem.Descendants(ldElem.Name.Namespace + "LN0"));
            var childDOI = childLN.Descendants();

            bool lnHasMappedStatus = childLN.Any(x => x.Attribute("isMapped") != null && x.Attribute("isMapped").Value.Equals("true"));
            bool doiHasMappedStatus = childDOI.Any(x => x.Attribute("isMapped") != null && x.Attribute("isMapped").Value.Equals("true"));

            if (!lnHasMappedStatus && !doiHasMappedStatus)
            {
                if (ldElem.Attribute("isChildrenMapped") != null)
					ldElem.Attribute("isChildrenMapped").Remove();
            }
        }
    }
}
