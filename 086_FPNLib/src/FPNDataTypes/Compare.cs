/*
 * Defines the tree node used for comparison, along with summary structs that count unsupported and
 * incompatible Ln classes for a physical and a virtual device. Each cFPNCompareNode holds its own
 * list of child nodes. A case-insensitive indexer looks children up by name. Clone rebuilds the
 * child list recursively, so a copy can be edited without changing the source tree's structure.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;

namespace FPNDataTypes
{
    internal class cDATreeNode
    {
        public string ID { get; set; }
        public string ChildrenType { get; set; }
        public string ParentType { get; set; }
    }
    public class cFPNCompareNode : cFPNNode, ICloneable
    {
        public bool IsDummy { get; set; }

        public bool IsUnique { get; set; }

        public List<cFPNCompareNode> ChildNodes { get; set; }

        /// <summary>
        /// Returns the first child whose Name matches under invariant-culture ignore-case rules, so
        /// with children "Pos" and "POS" a lookup of "pos" gives "Pos". Returns null when there is
        /// no child list or no child matches.
        /// </summary>
        internal cFPNCompareNode this[string Name]
        {
            get
            {
                if (ChildNodes == null) return null;
                return ChildNodes.FirstOrDefault(childNode => childNode.Name.Equals(Name, StringComparison.InvariantCultureIgnoreCase));
            }
        }
        public Color NodeColor { get; set; }
        public int InstanceCount { get; set; }

        public string LogicalDeviceName { get; set; }
        public string LogicalDeviceInst { get; set; }
        public string LNTypeName { get; set; }
        public string Description { get; set; }
        public XElement NodeXML { get; set; }
        public object Clone()
        {
            // Each child is cloned through its own Clone, so the whole subtree is copied
            // recursively. NodeXML is assigned as the same XElement reference, so the clone and
            // the source share it.
            return new cFPNCompareNode()
            {
                Name = Name ,
                Attributes = Attributes,
                ChildNodes = ChildNodes == null ? null : ChildNodes.ConvertAll(node => (cFPNCompareNode)node.Clone()),
                ElementPath = ElementPath,
                InstanceCount = InstanceCount,
                IsDummy = IsDummy,
                IsUnique = IsUnique,
                LNTypeName = LNTypeName,
                LogicalDeviceInst = LogicalDeviceInst,
                LogicalDeviceName = LogicalDeviceName,
                NodeColor = NodeColor,
                NodeType = NodeType,
                NodeXML = NodeXML ,
            };
        }
        
    }
    public struct StructFPNCompatibilitySummary
    {
        public string PhysicalDeviceName { get; set; }
        public string VirtualDeviceName { get; set; }
        public uint NumberOfUnsupportedLnClasses { get; set; }
        public List<string> UnsupportedLnClasses { get; set; }
        public uint NumberOfIncompatibleLnClasses { get; set; }
        public List<StructFPNIncompatibleLnClasses> IncompatibleLnClasses { get; set; }
    }

    public struct StructFPNIncompatibleLnClasses
    {
        public string LnClass { get; set; }
        /// <summary>
        /// DisplayName sets the label that a property grid or a bound view shows for this property.
        /// </summary>
        [System.ComponentModel.DisplayName("Virtual Devices Count")]
        public int VirtualDevicesCount { get; set; }
        [System.ComponentModel.DisplayName("Physical Devices Count")]
        public int PhysicalDevicesCount { get; set; }
    }

}
