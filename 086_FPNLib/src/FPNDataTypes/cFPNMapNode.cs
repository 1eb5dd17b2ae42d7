/*
 * Models a node in a mapping tree that records whether it, and its direct children, are mapped to
 * other node paths.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace FPNDataTypes
{
    public class cFPNMapNode : cFPNNode
    {
        private bool isMapped;

        public bool IsMapped
        {
            get { return isMapped; }
            // Setting the flag to false also clears MappedNodePath, so an unmapped node keeps no
            // old path. Setting it to true leaves the path unchanged.
            set { isMapped = value;
                if(!isMapped){
                    MappedNodePath = string.Empty;
                }
            }
        }
        public bool IsEnabled { get; set; }
        public string MappedNodePath { get; set; }

        public bool IsMultiMapped
        {
            get
            {
                // Paths are kept comma-separated, so "A,B" splits into two parts and counts as
                // multi-mapped, while "A" alone does not.
                return !string.IsNullOrEmpty(MappedNodePath) && MappedNodePath.Split(',').Length > 1;
            }
        }
        public List<cFPNMapNode> ChildNodes { get; set; }

        public bool AllChildrenMapped
        {
            get {
                // Checks direct children only. An empty list gives true because Find returns null.
                // With no list, the node's own flag is used.
                if (ChildNodes != null)
                    {
                    return ChildNodes.Find(x => x.IsMapped == false) == null;
                }
                else
                {
                    return IsMapped;
                }
            }
        }

        public bool AnyChildrenMapped
        {
            get
            {
                if (ChildNodes != null)
                {
                    // An empty list gives false here, the opposite of AllChildrenMapped.
                    return ChildNodes.Any(x => x.IsMapped == true);
                }
                else
                {
                    return IsMapped;
                }
            }
        }

        public bool VirtualDataTypePresent { get; set; }

        public string GetAttributeValue(string attributeName)
        {
            string attributeValue = string.Empty;

            if (Attributes != null)
            {
                // Keys are matched exactly and case-sensitively; when no key matches,
                // FirstOrDefault gives the default value rather than string.Empty.
                attributeValue = Attributes.Where(x => x.Key == attributeName).Select(x => x.Value).FirstOrDefault();
            }

            return attributeValue;

        }
    }
}
