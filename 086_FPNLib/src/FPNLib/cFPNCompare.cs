/*
 * Compares a virtual and a physical IED description, both SCL XML documents, by logical node type
 * and by the data tree under each type. GetCompatibilitySummary turns each document's LNodeType
 * templates into nodes that carry instance counts, groups them by lnClass, and reports virtual
 * classes that the physical side lacks or has too few instances of. FillComareViewDetails then
 * expands those same nodes into DO, SDO, DA and BDA subtrees. It aligns each virtual LN against
 * clones of the physical nodes of its class, filling gaps with dummy nodes and marking differences
 * as node colours. It also collects RCB, GCB, data set and logical device lists from both
 * documents. The summary must run first because it creates the node lists and the class lookup
 * that the view step reads; ReFillCompareViewDetails runs both in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FPNDataTypes;
using System.Drawing;

namespace FPNLib
{
    /// <summary>
    /// Holds the state of one comparison between fpnData's two documents; each list is rebuilt by
    /// the next run of the method that fills it.
    /// </summary>
    class cFPNCompare
    {
        /// <summary>
        /// One LN node per LNodeType of the virtual document, created by GetCompatibilitySummary;
        /// FillComareViewDetails gives each a DO subtree, may add dummy children and finally
        /// reorders the list by its Name_LNTypeName key.
        /// </summary>
        public List<cFPNCompareNode> VirtualIedCompareNodes;
        /// <summary>
        /// Keyed by a virtual node's Name + "_" + LNTypeName, so class XCBR with type id T1 gives
        /// "XCBR_T1"; the value holds the physical nodes of the same class, cloned for that virtual
        /// node and aligned against it.
        /// </summary>
        public Dictionary<string, List<cFPNCompareNode>> PhysicalIedCompareNodesByClassType;
        /// <summary>
        /// The physical document's LN nodes; the view step hands clones of these, not these nodes,
        /// to CompareLNs.
        /// </summary>
        private List<cFPNCompareNode> physicalIedCompareNodes;
        /// <summary>
        /// physicalIedCompareNodes grouped by lnClass; read by both GetCompatibilitySummary and
        /// FillComareViewDetails.
        /// </summary>
        private Dictionary<string, List<cFPNCompareNode>> physicalIedsByLNClass;
        private cFPNData fpnData;
        /// <summary>
        /// Recreated on each GetCompatibilitySummary call, so counts never carry over from an
        /// earlier run.
        /// </summary>
        private StructFPNCompatibilitySummary compatibilitySummary;

        /// <summary>
        /// Data set nodes of each document, with InstanceCount holding the number of FCDA entries.
        /// </summary>
        internal List<cFPNCompareNode> VirtualIedDataSets;
        internal List<cFPNCompareNode> PhysicalIedDataSets;

        /// <summary>
        /// Virtual RCB nodes split into buffered and unbuffered, with LNTypeName holding the datSet
        /// reference when one is present.
        /// </summary>
        internal List<cFPNCompareNode> VirtualIedBufferredRcbs;
        internal List<cFPNCompareNode> VirtualIedUnbufferredRcbs;

        internal List<cFPNCompareNode> PhysicalIedBufferredRcbs;
        internal List<cFPNCompareNode> PhysicalIedUnbufferredRcbs;


        /// <summary>
        /// GCB nodes, with LNTypeName holding datSet as for the RCBs.
        /// </summary>
        internal List<cFPNCompareNode> VirtualIedGcbs;
        internal List<cFPNCompareNode> PhysicalIedGcbs;

        /// <summary>
        /// The inst attribute value of each logical device, in the order the helper returns them.
        /// </summary>
        internal List<string> VirtualIedLDs;
        internal List<string> PhysicalIedLDs;


        /// <summary>
        /// Only stores the data; nothing is parsed until GetCompatibilitySummary runs.
        /// </summary>
        public cFPNCompare(cFPNData data)
        {
            this.fpnData = data;
        }

        /// <summary>
        /// For each virtual lnClass, the instance counts of all its LN types are summed and
        /// compared with the physical sum for that class. For example, virtual types with counts 2
        /// and 1 give 3; a physical sum of 2 adds an incompatible entry (physical 2, virtual 3) and
        /// colours both virtual nodes DarkOrange. A class that is absent on the physical side is
        /// listed as unsupported and coloured Red. An equal or larger physical sum leaves the class
        /// out of both lists.
        /// </summary>
        public StructFPNCompatibilitySummary GetCompatibilitySummary()
        {
            compatibilitySummary = new StructFPNCompatibilitySummary();
            try
            {
                // Both documents go through the same GetDeviceCompareNodes path, so their Name
                // (lnClass) and InstanceCount values can be compared directly.
                cIedHelper iedHelper = new cIedHelper(this.fpnData.VirtXMLObj);
                VirtualIedCompareNodes = this.GetDeviceCompareNodes(iedHelper);
                Dictionary<string, List<cFPNCompareNode>> virtualDeviceByLNClass = GetNodesByClass(VirtualIedCompareNodes);


                iedHelper = new cIedHelper(this.fpnData.PhysXMLObj);
                physicalIedCompareNodes = this.GetDeviceCompareNodes(iedHelper);
                physicalIedsByLNClass = GetNodesByClass(physicalIedCompareNodes); 


                // The lists start empty rather than null, so a fully compatible pair yields empty
                // lists and zero counts.
                compatibilitySummary.IncompatibleLnClasses = new List<StructFPNIncompatibleLnClasses>();
                compatibilitySummary.UnsupportedLnClasses = new List<string>();

                compatibilitySummary.NumberOfIncompatibleLnClasses = 0;
                compatibilitySummary.NumberOfUnsupportedLnClasses = 0;

                foreach (KeyValuePair<string, List<cFPNCompareNode>> LNclass in virtualDeviceByLNClass)
                {
                    string LNclassName = LNclass.Key;
                    List<cFPNCompareNode> physicalLnClasses;
                    if (physicalIedsByLNClass.TryGetValue(LNclassName, out physicalLnClasses))
                    {
                        //Both physic and virtual IED contains this L-class node
                        int numberOfVirtualLNclassInstances = LNclass.Value.Sum(node => node.InstanceCount);
                        int numberOfPhysicalLNclassInstances = physicalLnClasses.Sum(node => node.InstanceCount);

                        // Only strictly fewer physical instances fails; a physical surplus counts
                        // as compatible.
                        if (numberOfPhysicalLNclassInstances< numberOfVirtualLNclassInstances)
                        {
                            //We have an incompatibility 
                            //Physical IED does not meet virtual LN class instance requirements
                            compatibilitySummary.IncompatibleLnClasses.Add(new StructFPNIncompatibleLnClasses { LnClass = LNclassName, PhysicalDevicesCount = numberOfPhysicalLNclassInstances, VirtualDevicesCount = numberOfVirtualLNclassInstances });
                            compatibilitySummary.NumberOfIncompatibleLnClasses++;
                            LNclass.Value.ForEach(node => node.NodeColor = Color.DarkOrange);

                        }
                    }
                    else
                    {
                        
                        //We have an unsupported LN class
                        compatibilitySummary.UnsupportedLnClasses.Add(LNclassName);
                        compatibilitySummary.NumberOfUnsupportedLnClasses++;

                        LNclass.Value.ForEach(node => node.NodeColor = Color.Red);
                    }
                }
            }
            catch (Exception)
            {
                // A description that fails to load or parse is no summary; the caller reports it.
                throw;
            }

            return compatibilitySummary;
        }

        /// <summary>
        /// Must follow GetCompatibilitySummary, whose node lists and physicalIedsByLNClass it
        /// reads. It first expands every LN node of both documents into its data tree. For each
        /// virtual LN it then clones the physical nodes of the same class, aligns them with
        /// CompareLNs and stores them under the virtual node's key. Control blocks, data sets and
        /// logical devices are then read again from both documents, and the virtual LN list is
        /// sorted last.
        /// </summary>
        public void FillComareViewDetails()
        {
            // A new dictionary on each call means a rerun replaces the candidate lists instead of
            // extending them.
            this.PhysicalIedCompareNodesByClassType = new Dictionary<string, List<cFPNCompareNode>>();

            // FillNodes gives every LN node a fresh ChildNodes list, so dummy children added by an
            // earlier run are discarded.
            FillNodes(VirtualIedCompareNodes, this.fpnData.VirtXMLObj);
            FillNodes(physicalIedCompareNodes, this.fpnData.PhysXMLObj);

            /////===============>Compare virtual lns with physical 
            foreach (cFPNCompareNode virtualDeviceCompareNode in VirtualIedCompareNodes)
            {
                string keyName = virtualDeviceCompareNode.Name + "_" + virtualDeviceCompareNode.LNTypeName;

                List<cFPNCompareNode> physicalLNclassCompareNodes;
                // When the class is absent, TryGetValue leaves the out value null, and that
                // virtual node gets no dictionary entry.
                physicalIedsByLNClass.TryGetValue(virtualDeviceCompareNode.Name, out physicalLNclassCompareNodes);
                if (physicalLNclassCompareNodes != null)
                {
                    // ConvertAll builds a new list per virtual node, so each virtual type of a
                    // class is aligned against its own candidate list.
                    List<cFPNCompareNode> physicalCandidatesForClass = physicalLNclassCompareNodes.ConvertAll(node => (cFPNCompareNode)node.Clone());
                    // Unlike the summary, a single virtual type's count is tested here against the
                    // whole physical class total: a virtual type with 3 instances against physical
                    // types with 1 and 1 turns DarkOrange.
                    int Phytotal = physicalCandidatesForClass.Sum(node => node.InstanceCount);
                    if (virtualDeviceCompareNode.InstanceCount > Phytotal)
                    {
                        virtualDeviceCompareNode.NodeColor = Color.DarkOrange;
                    }

                    CompareLNs(virtualDeviceCompareNode, physicalCandidatesForClass);

                    // Dictionary.Add throws ArgumentException if two virtual nodes share both
                    // lnClass and type id.
                    PhysicalIedCompareNodesByClassType.Add(keyName, physicalCandidatesForClass);
                }
            }

            // virtIedHelper reads PhysXMLObj and fpnIedHelper reads VirtXMLObj, so each list below
            // filled from virtIedHelper is a Physical one and each filled from fpnIedHelper is a
            // Virtual one.
            cIedHelper virtIedHelper = new cIedHelper(this.fpnData.PhysXMLObj);
            cIedHelper fpnIedHelper = new cIedHelper(this.fpnData.VirtXMLObj);

            this.VirtualIedUnbufferredRcbs = GetCompareNodesFromXElements(fpnIedHelper.GetAllRCBsUnbuffred(), FPNNodeType.RCB);
            this.VirtualIedBufferredRcbs = GetCompareNodesFromXElements(fpnIedHelper.GetAllRCBsBuffred(), FPNNodeType.RCB);
            this.PhysicalIedUnbufferredRcbs = GetCompareNodesFromXElements(virtIedHelper.GetAllRCBsUnbuffred(), FPNNodeType.RCB);
            this.PhysicalIedBufferredRcbs = GetCompareNodesFromXElements(virtIedHelper.GetAllRCBsBuffred(), FPNNodeType.RCB);

            this.PhysicalIedGcbs = GetCompareNodesFromXElements(virtIedHelper.GetAllGCBs(), FPNNodeType.GCB);
            this.VirtualIedGcbs = GetCompareNodesFromXElements(fpnIedHelper.GetAllGCBs(), FPNNodeType.GCB);

            this.VirtualIedDataSets = GetCompareNodesFromXElements(fpnIedHelper.GetAllDataSets(), FPNNodeType.DataSet);
            this.PhysicalIedDataSets = GetCompareNodesFromXElements(virtIedHelper.GetAllDataSets(), FPNNodeType.DataSet);

            this.VirtualIedLDs = new List<string>();
            this.PhysicalIedLDs = new List<string>();
            foreach (XElement element in fpnIedHelper.GetAllLDs())
            {
                // FirstOrDefault returns null for an LDevice without an inst attribute, and
                // reading Value then throws NullReferenceException.
                this.VirtualIedLDs.Add(element.Attributes().FirstOrDefault(attr => attr.Name.LocalName.Equals("inst")).Value);
            }
            foreach (XElement element in virtIedHelper.GetAllLDs())
            {
                this.PhysicalIedLDs.Add(element.Attributes().FirstOrDefault(attr => attr.Name.LocalName.Equals("inst")).Value);
            } 

            // Sort the virtual Ied LNs by the Name
            SortedList<string, cFPNCompareNode> sortedList = new SortedList<string, cFPNCompareNode>();
            foreach(var element in this.VirtualIedCompareNodes)
            {
                // The keys use the same Name_LNTypeName form as the dictionary above;
                // SortedList.Add throws on a duplicate key, and the order comes from the default
                // string comparer applied to the whole key.
                sortedList.Add(element.Name + "_" + element.LNTypeName, element);
            }
            // Clearing and refilling keeps the same list object, so any holder of
            // VirtualIedCompareNodes sees the sorted order.
            this.VirtualIedCompareNodes.Clear();
            foreach (var element in sortedList.Values)
            {
                this.VirtualIedCompareNodes.Add(element);
            }

        }

        /// <summary>
        /// Maps each element through CreateFpnCompareNode in input order; ToList enumerates the
        /// elements once, here.
        /// </summary>
        private static List<cFPNCompareNode> GetCompareNodesFromXElements(IEnumerable<XElement> xElements, FPNNodeType nodeType)
        {
            return xElements.Select(xElement => CreateFpnCompareNode(xElement, nodeType)).ToList();
        }


        /// <summary>
        /// Recolours the node and every descendant depth-first; a null ChildNodes ends that branch.
        /// </summary>
        void SetAllNodesColor(cFPNCompareNode virtualDeviceCompareNode, Color color)
        {
            virtualDeviceCompareNode.NodeColor = color;
            if (virtualDeviceCompareNode.ChildNodes != null)
            {
                foreach (cFPNCompareNode node in virtualDeviceCompareNode.ChildNodes)
                {
                    SetAllNodesColor(node, color);
                }
            }
        }

        /// <summary>
        /// Aligns one physical node's children with one virtual node's children by name,
        /// recursively, so that matching names sit at the same index on both sides. A virtual child
        /// without a physical match gets a dummy physical twin shaped like its subtree, and the
        /// child's subtree and the virtual parent turn Blue. A physical child without a virtual
        /// match gets a dummy virtual twin, and the child's subtree and the physical parent turn
        /// Blue.
        /// </summary>
        void CompareLNs(cFPNCompareNode virtualDeviceCompareNode, cFPNCompareNode physicalDeviceCompareNode)
        {
            if (virtualDeviceCompareNode.IsDummy)
            {
                return;
            }
            if ( physicalDeviceCompareNode.IsDummy)
            {
                return;
            }
            if (virtualDeviceCompareNode.ChildNodes != null && virtualDeviceCompareNode.ChildNodes.Count > 0)
            {
                for (int index = 0; index < virtualDeviceCompareNode.ChildNodes.Count; index++)
                {


                    cFPNCompareNode ven = virtualDeviceCompareNode.ChildNodes[index];

                    if (ven.IsDummy)
                    {
                        continue;
                    }


                    // A null result from the name lookup is treated as having no physical match.
                    cFPNCompareNode physicalChild = physicalDeviceCompareNode[ven.Name];
                    if (physicalChild == null)
                    {
                        physicalChild = CreateDummyCompareNode();
                        FillEmptyNodes(ven, physicalChild);
                        // Insert accepts any index up to Count, so this guard allows appending at
                        // the end; past that, the dummy is built but neither inserted nor
                        // coloured.
                        if (index <= physicalDeviceCompareNode.ChildNodes.Count)
                        {
                            physicalDeviceCompareNode.ChildNodes.Insert(index, physicalChild);
                            SetAllNodesColor(ven, Color.Blue);
                            virtualDeviceCompareNode.NodeColor = Color.Blue;
                        }

                    }
                    else
                    {
                        // A match found at another position is moved to the virtual child's index,
                        // so both sides list it at the same position.
                        int currentIndex = physicalDeviceCompareNode.ChildNodes.IndexOf(physicalChild);
                        if (currentIndex != index)
                        {
                            physicalDeviceCompareNode.ChildNodes.RemoveAt(currentIndex);
                            if (index > currentIndex)
                            {
                                index--;
                            }
                            physicalDeviceCompareNode.ChildNodes.Insert(index, physicalChild);
                        }
                    }

                    // physicalChild is non-null in both branches, as either the match or a new
                    // dummy; a dummy stops the recursion at its first check.
                    if (ven != null && physicalChild != null)
                    {

                        CompareLNs(ven, physicalChild);
                    }
                }
            }
            // The second pass runs the other way and looks for physical children that the virtual
            // side lacks.
            if (physicalDeviceCompareNode.ChildNodes != null && physicalDeviceCompareNode.ChildNodes.Count > 0)
            {
                for (int index = 0; index < physicalDeviceCompareNode.ChildNodes.Count; index++)
                {
                    cFPNCompareNode physicalChild = physicalDeviceCompareNode.ChildNodes[index];

                    if (physicalChild.IsDummy)
                    {
                        continue;
                    }


                    cFPNCompareNode mnode = virtualDeviceCompareNode[physicalChild.Name];

                    if (mnode == null)
                    {
                        // Same index guard as above; if it fails, no virtual dummy is inserted,
                        // but the colouring below still happens.
                        if (index <= virtualDeviceCompareNode.ChildNodes.Count)
                        {
                            mnode = CreateDummyCompareNode();
                            FillEmptyNodes(physicalChild, mnode);
                            virtualDeviceCompareNode.ChildNodes.Insert(index, mnode);
                        }
                        SetAllNodesColor(physicalChild, Color.Blue);
                        physicalDeviceCompareNode.NodeColor = Color.Blue;
                    }
                }
            }
        }

        /// <summary>
        /// Aligns one virtual node's children against those of every non-dummy physical candidate
        /// at once, then recurses with the matching children of all candidates. For each non-dummy
        /// virtual child, a candidate either has a child of the same name, which is moved to the
        /// virtual index and checked with ComparePhysicalToVirtual, or gets a dummy there. A dummy
        /// turns the virtual child's subtree Red and the virtual parent Blue. At LN level it also
        /// flags physical children beyond the virtual child count.
        /// </summary>
        void CompareLNs(cFPNCompareNode virtualDeviceCompareNode, List<cFPNCompareNode> physicalDeviceCompareNodes)
        {
            if (virtualDeviceCompareNode.IsDummy)
            {
                return;
            }
            if (virtualDeviceCompareNode.ChildNodes != null && virtualDeviceCompareNode.ChildNodes.Count > 0)
            {
                // Reused for each virtual child: it collects that child's counterpart, match or
                // dummy, from every candidate and is passed to the recursive call, which finishes
                // before the list is cleared again.
                List<cFPNCompareNode> physicalChilds = new List<cFPNCompareNode>();
                for (int virtIndex = 0; virtIndex < virtualDeviceCompareNode.ChildNodes.Count; virtIndex++)
                {
                    cFPNCompareNode ven = virtualDeviceCompareNode.ChildNodes[virtIndex];

                    if (ven.IsDummy)
                    {
                        continue;
                    }

                    physicalChilds.Clear();
                    cFPNCompareNode physicalParent = null;
                    for (int fpnIndex = 0; fpnIndex < physicalDeviceCompareNodes.Count; fpnIndex++)
                    {
                        physicalParent = physicalDeviceCompareNodes[fpnIndex];
                        if (physicalParent.IsDummy)
                        {
                            continue;
                        }

                        cFPNCompareNode physicalChild = physicalParent[ven.Name];

                        if (physicalChild == null)
                        {
                            physicalChild = CreateDummyCompareNode();
                            FillEmptyNodes(ven, physicalChild);
                            // When virtIndex is past the end of this candidate's children, the
                            // dummy is appended instead of inserted.
                            if (virtIndex < physicalParent.ChildNodes.Count)
                            {
                                physicalParent.ChildNodes.Insert(virtIndex, physicalChild);
                            }
                            else
                            {
                                physicalParent.ChildNodes.Add(physicalChild);
                            }

                            // Colours are set per candidate, so the last candidate visited
                            // decides: a match in a later candidate sets the child and parent back
                            // to Black after a miss in an earlier one.
                            SetAllNodesColor(ven, Color.Red);
                            virtualDeviceCompareNode.NodeColor = Color.Blue;
                        }
                        else
                        {
                            int currentIndex = physicalParent.ChildNodes.IndexOf(physicalChild);
                            if (currentIndex != virtIndex)
                            {
                                physicalParent.ChildNodes.RemoveAt(currentIndex);
                                if (virtIndex > currentIndex)
                                {
                                    virtIndex--;
                                }
                                physicalParent.ChildNodes.Insert(virtIndex, physicalChild);
                            }

                            virtualDeviceCompareNode.ChildNodes[virtIndex].NodeColor = Color.Black;
                            virtualDeviceCompareNode.NodeColor = Color.Black;

                            // When the physical child has children, this marks those with no
                            // virtual counterpart and sets the virtual child Blue or Black,
                            // overriding the Black set just above if a difference exists.
                            ComparePhysicalToVirtual(ven, physicalChild);
                        }
                        physicalChilds.Add(physicalChild);
                    }
                    // physicalChilds holds one entry per non-dummy candidate, so it is empty only
                    // when every candidate is a dummy.
                    if (ven != null && physicalChilds.Count > 0)
                    {
                        CompareLNs(ven, physicalChilds);
                    }
                }

                //Check if this the node is LN
                if (virtualDeviceCompareNode.NodeType != FPNNodeType.LN)
                {
                    // The surplus check below runs only for LN nodes, the top of each tree; DO and
                    // deeper levels return here.
                    return;
                }


                //Check for More physical Nodes than Virtual
                int virtualLnObjectCount = virtualDeviceCompareNode.ChildNodes.Count;
                // virtualLnObjectCount is taken before any dummy is appended, so children past the
                // original virtual count turn Red in every candidate. For example, with 3 virtual
                // children and candidates of 5 and then 6 children, the first candidate adds two
                // dummies, bringing the virtual side to 5. For the second, only index 3 passes the
                // count test, and one more dummy makes 6, so the virtual side ends as long as the
                // longest candidate.
                bool virtBeenModified = false;

                for (int fpnIndex = 0; fpnIndex < physicalDeviceCompareNodes.Count; fpnIndex++)
                {
                    cFPNCompareNode physicalParent = physicalDeviceCompareNodes[fpnIndex];
                    if (virtualLnObjectCount < physicalParent.ChildNodes.Count)
                    {
                        physicalParent.NodeColor = Color.Blue;

                        for (int index = virtualLnObjectCount; index < physicalParent.ChildNodes.Count; index++)
                        {
                            SetAllNodesColor(physicalParent.ChildNodes[index], Color.Red);

                            if (!virtBeenModified || virtualDeviceCompareNode.ChildNodes.Count < physicalParent.ChildNodes.Count)
                            {

                                cFPNCompareNode dummyChild = CreateDummyCompareNode();

                                FillEmptyNodes(physicalParent.ChildNodes[index], dummyChild);
                                virtualDeviceCompareNode.ChildNodes.Add(dummyChild);

                                virtualDeviceCompareNode.NodeColor = Color.Blue;
                            }
                        }

                        // Set only after the inner loop, so the first oversized candidate adds a
                        // dummy for each of its extra children, and later ones add dummies only
                        // until the virtual count reaches theirs.
                        virtBeenModified = true;
                    }

                }

            }
        }


        /// <summary>
        /// Handles a matched pair: each non-dummy physical child whose name has no virtual
        /// counterpart turns Red with its subtree and makes the physical node Blue. The virtual
        /// node ends Blue if at least one such child was found and Black otherwise. A physical node
        /// without children leaves both colours unchanged, and virtual-only children are not
        /// checked here.
        /// </summary>
        void ComparePhysicalToVirtual(cFPNCompareNode virtualNode, cFPNCompareNode physicalNode)
        {
            if (physicalNode.ChildNodes != null && physicalNode.ChildNodes.Count > 0)
            {
                bool isdifferenceFound = false;
                for (int index = 0; index < physicalNode.ChildNodes.Count; index++)
                {
                    cFPNCompareNode child = physicalNode.ChildNodes[index];
                    if (!child.IsDummy)
                    {
                        if (virtualNode[child.Name] == null)
                        {
                            SetAllNodesColor(child, Color.Red);
                            physicalNode.NodeColor = Color.Blue;
                            isdifferenceFound = true;
                        }
                    }
                }

                if (isdifferenceFound)
                {
                    virtualNode.NodeColor = Color.Blue;
                }
                else
                {
                    virtualNode.NodeColor = Color.Black;
                }
            }
        }

        /// <summary>
        /// Mirrors the shape of source's subtree under target with dummy nodes, one per source
        /// child, appended after target's existing children. Both ChildNodes lists must be
        /// non-null; dummies from CreateDummyCompareNode always have one, and leaf dummies keep it
        /// empty.
        /// </summary>
        void FillEmptyNodes(cFPNCompareNode source, cFPNCompareNode target)
        {
            foreach (cFPNCompareNode childSource in source.ChildNodes)
            {
                cFPNCompareNode child = CreateDummyCompareNode();
                target.ChildNodes.Add(child);

                if (childSource.ChildNodes != null && childSource.ChildNodes.Count > 0)
                {
                    FillEmptyNodes(childSource, child);
                }
            }
        }

        /// <summary>
        /// Every comparison loop checks IsDummy to skip placeholders; the empty ChildNodes list
        /// lets FillEmptyNodes and the insertions add to it directly.
        /// </summary>
        cFPNCompareNode CreateDummyCompareNode()
        {
            return new cFPNCompareNode()
            {
                IsDummy = true,
                Name = string.Empty,
                ChildNodes = new List<cFPNCompareNode>()
            };
        }

        /// <summary>
        /// Rebuilds everything from the documents in the required order; the summary's return value
        /// is dropped here but is still kept in compatibilitySummary.
        /// </summary>
        public void ReFillCompareViewDetails()
        {
            GetCompatibilitySummary();
            FillComareViewDetails();
        }

        /// <summary>
        /// Groups nodes by Name, which for LN nodes is the lnClass; each list keeps its nodes in
        /// input order.
        /// </summary>
        private static Dictionary<string, List<cFPNCompareNode>> GetNodesByClass(IEnumerable<cFPNCompareNode> compareNodes)
        {
            Dictionary<string, List<cFPNCompareNode>> nodesDictionary = new Dictionary<string, List<cFPNCompareNode>>();
            foreach (cFPNCompareNode compareNode in compareNodes)
            {
                string name = compareNode.Name;
                List<cFPNCompareNode> list;

                if (!nodesDictionary.ContainsKey(name))
                {
                    list = new List<cFPNCompareNode>();
                    nodesDictionary.Add(name, list);
                }
                else
                {
                    list = nodesDictionary[name];
                }

                list.Add(compareNode);
            }

            return nodesDictionary;
        }

        /// <summary>
        /// Builds one LN node per LNodeType in DataTypeTemplates, with Name from lnClass and
        /// LNTypeName from id. InstanceCount is the number of LN instances in the IED's logical
        /// devices that have the same lnClass and an lnType equal to that id. Types that no
        /// instance uses are still included, with a count of 0. Any exception inside the try, such
        /// as one from a missing attribute, makes it return null.
        /// </summary>
        List<cFPNCompareNode> GetDeviceCompareNodes(cIedHelper iedHelper)
        {
            List<cFPNCompareNode> virtualDeviceCompareNodes = new List<cFPNCompareNode>();
            try
            {
                List<XElement> lnInstances = new List<XElement>();

                cIedHelper helper = iedHelper;
                // Instances from all logical devices are gathered before counting, so a type used
                // in several devices gets one combined count.
                IEnumerable<XElement> ldInstances = cIedHelper.GetAllLogicalDevices(iedHelper.GetIedElement());
                XElement dataTypeTemplates = helper.GetDataTypeTemplates();


                foreach (XElement ld in ldInstances)
                {
                    lnInstances.AddRange(cIedHelper.GetAllLNsInLD(ld));
                }

                //Group all LN types by the number of their instances
                var lNodesWithMoreThanOneInstanceQuery =
                    from lnType in dataTypeTemplates.Descendants(dataTypeTemplates.Name.Namespace + "LNodeType")
                    let num = lnInstances.Count(lnNode =>
                        lnNode.Attribute("lnClass").Value == lnType.Attribute("lnClass").Value &&
                        lnNode.Attribute("lnType").Value == lnType.Attribute("id").Value)
                    group lnType by num
                    into lnTypeGroup
                    select lnTypeGroup;

                // Grouping only affects order: nodes come out group by group, with groups in order
                // of each count's first appearance and templates in document order within a group.
                // Templates with counts 2, 0 and 2 therefore come out first, third, second.
                foreach (IGrouping<int, XElement> lnTypeGroup in lNodesWithMoreThanOneInstanceQuery)
                {
                    foreach (XElement lnType in lnTypeGroup)
                    {
                        cFPNCompareNode virtualLn = new cFPNCompareNode()
                        {
                            Name = lnType.Attribute("lnClass").Value,
                            NodeType = FPNNodeType.LN,
                            InstanceCount = lnTypeGroup.Key,
                            LNTypeName = lnType.Attribute("id").Value,
                            NodeXML = lnType
                        };
                        virtualDeviceCompareNodes.Add(virtualLn);
                    }
                }
            }
            catch (Exception)
            {
                return null;
            }

            return virtualDeviceCompareNodes;
        }

        /// <summary>
        /// An InstanceCount of -1 marks nodes below LN level, which are not counted. NodeXML holds
        /// the DOType definition rather than the DO element, LNTypeName holds the DO's type id, and
        /// Description falls back to empty when desc is absent.
        /// </summary>
        cFPNCompareNode CreateDoCompareNode(XElement doNode, XElement doTypeNode)=> new cFPNCompareNode()
        {
            Name = doNode.Attribute("name").Value,
            LNTypeName = doNode.Attribute("type").Value,
            Description = doNode.Attribute("desc") != null ? doNode.Attribute("desc").Value : string.Empty,
            InstanceCount = -1,
            NodeXML = doTypeNode,
            NodeType = FPNNodeType.DOType,
            ChildNodes = new List<cFPNCompareNode>()
        };

        /// <summary>
        /// Used for DA, SDO and BDA elements; LNTypeName takes type when present and otherwise
        /// bType, and an element with neither throws NullReferenceException.
        /// </summary>
        cFPNCompareNode CreateDACompareNode(XElement elem, FPNNodeType nodeType)=> new cFPNCompareNode()
        {
            Name = elem.Attribute("name").Value,
            LNTypeName = elem.Attribute("type") == null ? elem.Attribute("bType").Value : elem.Attribute("type").Value,
            InstanceCount = -1,
            NodeXML = elem,
            NodeType = nodeType,
            ChildNodes = new List<cFPNCompareNode>()
        };

        /// <summary>
        /// Builds the nodes for data sets, RCBs and GCBs. A data set's InstanceCount becomes its
        /// FCDA count, for example 4 for four FCDA elements. An RCB or GCB keeps -1 and takes its
        /// datSet attribute, matched by local name ignoring case, as LNTypeName, which stays unset
        /// when there is none. A missing name attribute throws.
        /// </summary>
        static cFPNCompareNode CreateFpnCompareNode(XElement elem, FPNNodeType nodeType)
        {
            cFPNCompareNode node = new cFPNCompareNode()
            {
                Name = elem.Attribute("name").Value,
                InstanceCount = -1,
                NodeXML = elem,
                NodeType = nodeType,
            };
            switch (nodeType)
            {
                case FPNNodeType.DataSet:
                    node.InstanceCount = elem.Descendants().Count(childEle => childEle.Name.LocalName.Equals("FCDA"));
                    break;
                case FPNNodeType.RCB:
                case FPNNodeType.GCB:
                    XAttribute datSet = elem.Attributes().FirstOrDefault(attr =>
                        attr.Name.LocalName.Equals("datSet", StringComparison.InvariantCultureIgnoreCase));
                    if (datSet != null)
                    {
                        node.LNTypeName = datSet.Value;
                    }
                    break;
            }

            return node;
        }

        /// <summary>
        /// Called once per document with that document's LN nodes. It rebuilds each node's children
        /// as one DO node per DO element whose DOType helper.GetDoType finds, and expands each with
        /// GetDA; a DO whose lookup returns null is left out.
        /// </summary>
        void FillNodes(List<cFPNCompareNode> VirtualDeviceCompareNodes, XDocument deviceXml)
        {
            cIedHelper helper = new cIedHelper(deviceXml);

            foreach (cFPNCompareNode virtualCompareNode in VirtualDeviceCompareNodes)
            {
                virtualCompareNode.ChildNodes = new List<cFPNCompareNode>();

                // Descendants picks up DO elements at any depth below the LNodeType, not only
                // direct children.
                foreach (XElement element in virtualCompareNode.NodeXML.Descendants())
                {
                    if (element.Name.LocalName != "DO")
                    {
                        continue;
                    }

                    // The name is compared as an XName without a namespace; a DO with no type
                    // attribute makes Value throw.
                    string doTypeName = element.Attributes().FirstOrDefault(attr => attr.Name == "type").Value;
                    XElement doTypeNode = helper.GetDoType(doTypeName);

                    if (doTypeNode != null)
                    {
                        cFPNCompareNode doCompareNode = CreateDoCompareNode(element, doTypeNode);
                        virtualCompareNode.ChildNodes.Add(doCompareNode);
                        doCompareNode.ChildNodes = new List<cFPNCompareNode>();
                        this.GetDA(new List<XElement>() { doTypeNode }, doCompareNode, deviceXml);

                    }
                }
            }

        }

        /// <summary>
        /// Expands the direct child elements of the listed DOTypes. Each DA becomes a DA node,
        /// expanded into BDAs when it names a type. Each SDO with a non-empty type becomes an SDO
        /// node, expanded recursively when a DOType with that id exists. Other element kinds are
        /// ignored, and an SDO without a type is not added at all.
        /// </summary>
        void GetDA(List<XElement> doTypeList, cFPNCompareNode doNode, XDocument deviceXml)
        {
            if (doTypeList != null && doTypeList.Count() > 0)
            {
                foreach (XElement doType in doTypeList)
                {
                    foreach (XElement elem in doType.Elements())
                    {
                        switch (elem.Name.LocalName)
                        {
                            case "DA":
                                {
                                    string daTypeName = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
                                    cFPNCompareNode daCompareNode = CreateDACompareNode(elem, FPNNodeType.DA);
                                    doNode.ChildNodes.Add(daCompareNode);

                                    // A DA without type, whose basic type is given only by bType,
                                    // stays a leaf with the empty list that CreateDACompareNode
                                    // gave it.
                                    if (!string.IsNullOrEmpty(daTypeName))
                                    {
                                        daCompareNode.ChildNodes = new List<cFPNCompareNode>();
                                        GetBDA(new List<string>() { daTypeName }, daCompareNode, deviceXml);
                                    }
                                }
                                break;
                            case "SDO":
                                string doTypeName0 = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
                                if (!string.IsNullOrEmpty(doTypeName0))
                                {
                                    // The DOType is searched by id across the whole document in
                                    // the root's namespace, not through the helper; a DOType
                                    // without id makes Value throw.
                                    XElement sdoType = deviceXml.Descendants(deviceXml.Root.Name.Namespace + "DOType").Where(x => x.Attribute("id").Value == elem.Attribute("type").Value).FirstOrDefault();

                                    cFPNCompareNode sdoCompareNode = CreateDACompareNode(elem, FPNNodeType.SDO);
                                    doNode.ChildNodes.Add(sdoCompareNode);
                                    if (sdoType != null)
                                    {
                                        sdoCompareNode.ChildNodes = new List<cFPNCompareNode>();
                                        this.GetDA(new List<XElement>() { sdoType }, sdoCompareNode, deviceXml);
                                    }
                                }
                                break;
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Expands a DAType into BDA child nodes, recursing into structured BDA types.
        /// complexTypeNames holds the DATypes on the current recursion path, so a type that
        /// refers back to one of them is not expanded again.
        /// </summary>
        void GetBDA(List<string> daTypeNameList, cFPNCompareNode daiNodeNode, XDocument deviceXml, List<string> parentTypeNames = null)
        {
            // Copying the parent's list keeps each branch's path separate, so a DAType can still
            // be expanded again in a sibling branch. For example, if DAType A has a BDA of type B
            // and B has a BDA of type A, expanding A gives the path [A], B is expanded with the
            // path [A, B], and its BDA of type A stays a leaf.
            List<string> complexTypeNames = new List<string>(parentTypeNames ?? new List<string>());
            complexTypeNames.AddRange(daTypeNameList);

            foreach (string daTypeName in daTypeNameList)
            {
                // The DAType is looked up by id across the whole document; no match leaves the
                // node unchanged.
                XElement daType = deviceXml.Descendants(deviceXml.Root.Name.Namespace + "DAType").Where(x => x.Attribute("id").Value == daTypeName).FirstOrDefault();

                if (daType != null)
                {
                    IEnumerable<XElement> bdaNodes = daType.Elements(daType.Name.Namespace + "BDA");

                    if (bdaNodes != null && bdaNodes.Count() > 0)
                    {
                        // Replaces the list the caller set, but only when the DAType has at least
                        // one BDA; otherwise the node keeps its existing children.
                        daiNodeNode.ChildNodes = new List<cFPNCompareNode>();
                        foreach (XElement bdaNode in bdaNodes)
                        {
                            string bdaTypeName = bdaNode.Attribute("type") == null ? null : bdaNode.Attribute("type").Value;

                            cFPNCompareNode daCompareNode = CreateDACompareNode(bdaNode, FPNNodeType.BDA);
                            daiNodeNode.ChildNodes.Add(daCompareNode);
                            // A BDA with only a bType and no type stays a leaf.
                            if (!string.IsNullOrEmpty(bdaTypeName) && bdaTypeName != null)
                            {
                                if (!complexTypeNames.Contains(bdaNode.Attribute("type").Value))
                                {
                                    daCompareNode.ChildNodes = new List<cFPNCompareNode>();
                                    this.GetBDA(new List<string>() { bdaTypeName }, daCompareNode, deviceXml, complexTypeNames);
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
