using System.Collections.Generic;

namespace FPNDataTypes
{
    /// <summary>
    /// A node of an fPN tree (IED, LD, LN, DO, DA ...): its name, path in the SCL and attributes. The map
    /// and compare trees derive from it, each with its own child list.
    /// </summary>
    public class cFPNNode
    {
        public string Name { get; set; }
        public string ElementPath { get; set; }
        public FPNNodeType NodeType { get; set; }
        public List<KeyValuePair<string, string>> Attributes { get; set; }
    }
}
