/*
 * Reads a diagram built from Syncfusion nodes by naming convention. GetNodeType classifies a
 * top-level node from its name prefix together with its runtime shape class. The group helpers
 * then fetch a specific child of a feeder group, tie (busbar) group or busbar by position. Each
 * child getter takes the index the caller expects, checks that the child there has the expected
 * shape class and name prefix, and reports success through its bool result, leaving the out node
 * null on failure. The getters do not search, so callers must know each group's child layout. The
 * type-index and isolator-type helpers match group names against the prefix tables in PREFIX to
 * decide how many isolators a group carries.
 */
using System;
using Syncfusion.Windows.Forms.Diagram;

using MelbeZo.Globals;

namespace Diagram_Wrapper
{

	/// <summary>
	/// Every member is static and works only on the nodes passed in, so calls carry no shared state
	/// and may be made in any order.
	/// </summary>
	public static class DW
	{
		/// <summary>
		/// Fixed child positions in a busbar group: the name text at 0 and the line at 1.
		/// GetBbNameNode and GetBbLineNode use them only when the group has exactly two children.
		/// </summary>
		public const int	BB_LINE_NODE_INDEX				= 1;
		public const int	BB_NAME_NODE_INDEX				= 0;

        /// <summary>
        /// Classifies a node by pairing a name prefix with the shape class that prefix must have.
        /// Group, Line, TextNode and ControlNode are each accepted only under their own prefixes.
        /// </summary>
        public static teNodeType GetNodeType(Node node)
        {
            if (node != null)
            {
                // Only the first prefix that matches is tested against the node's class. A Line
                // named "Feeder Group 1" enters this branch, fails the Group check and ends as
                // UnknownNodeType without any later prefix being tried.
                if (node.Name.StartsWith("Feeder Group"))
                {
                    if (node is Group)
                    {
                        return teNodeType.FdrGrpNodeType;
                    }
                }
                else if (node.Name.StartsWith("Tie Group"))
                {
                    if (node is Group)
                    {
                        return teNodeType.BusbarGrpNodeType;
                    }
                }
                else if (node.Name.StartsWith("Busbar Left"))
                {
                    if (node is Group)
                    {
                        return teNodeType.BusbarLeftNodeType;
                    }
                }
                else if (node.Name.StartsWith("Busbar Right"))
                {
                    if (node is Group)
                    {
                        return teNodeType.BusbarRightNodeType;
                    }
                }
                else if (node.Name.StartsWith("Busbar Link"))
                {
                    // Unlike the group kinds, a busbar link is a bare Line rather than a Group.
                    if (node is Line)
                    {
                        return teNodeType.BusbarLinkNode;
                    }
                }
                else if (node.Name.StartsWith("CustomText"))
                {
                    if (node is TextNode)
                    {
                        return teNodeType.CustomTextNode;
                    }
                }
                else if (node.Name.StartsWith("SchemeMode"))
                {
                    if (node is TextNode)
                    {
                        return teNodeType.SchemeModeNode;
                    }
                }
                else if (node.Name.StartsWith("CTInfo"))
                {
                    // CTInfo is the only kind recognised as a ControlNode.
                    if (node is ControlNode)
                    {
                        return teNodeType.CTInfoNode;
                    }
                }
            }

            // Reached for a null node, a name with none of the prefixes, or a matching prefix
            // whose shape class did not fit.
            return teNodeType.UnknownNodeType;
        }

        /// <summary>
        /// Returns the position in PREFIX.FDR_GRP_TYPE_NAMES of the first prefix the group's name
        /// starts with, or -1. GetFdrGrpIsoType turns that position into an isolator layout.
        /// </summary>
        public static int GetFdrGrpTypeIndex(Group gnFdrGrp)
        {
            int i32Ret = -1;

            // A group with no children yields -1 even when its name matches, so an empty group is
            // never given a type.
            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount == 0))
            {
                return i32Ret;
            }

            // Table order settles overlaps. The loop stops at the first hit, so if one entry is a
            // prefix of a later one, names of the later kind resolve to the earlier index.
            for (int i = 0; i < PREFIX.FDR_GRP_TYPE_NAMES.Length; i++)
            {
                if (gnFdrGrp.Name.StartsWith(PREFIX.FDR_GRP_TYPE_NAMES[i]))
                {
                    i32Ret = i;
                    break;
                }
            }

            return i32Ret;
        }

        /// <summary>
        /// Returns the child at the caller-supplied position only if it is a Rectangle whose name
        /// starts with "CB.". No other child is examined.
        /// </summary>
        public static bool GetFdrGrpCbNode(Group gnFdrGrp, int i32CbIndex, out Rectangle rnOutCbNode)
        {
            // The out value is cleared first so that every false return leaves it null.
            rnOutCbNode = null;

            // The index must be below ChildCount. With 5 children, index 4 is the last one tried
            // and index 5 returns false.
            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CbIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CbIndex) is Rectangle)
            {
                Rectangle gnCbNode = gnFdrGrp.GetChild(i32CbIndex) as Rectangle;

                // The dot in "CB." keeps the "CBName" and "CBLine" children of the same group from
                // matching here.
                if (gnCbNode.Name.StartsWith("CB."))
                {
                    rnOutCbNode = gnCbNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Same position-then-check pattern for the breaker's label: succeeds only for a TextNode
        /// whose name starts with "CBName".
        /// </summary>
        public static bool GetFdrGrpCbNameNode(Group gnFdrGrp, int i32CbNameIndex, out TextNode tnOutCbNameNode)
        {
            tnOutCbNameNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CbNameIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CbNameIndex) is TextNode)
            {
                TextNode gnTnTmp = gnFdrGrp.GetChild(i32CbNameIndex) as TextNode;

                if (gnTnTmp.Name.StartsWith("CBName"))
                {
                    tnOutCbNameNode = gnTnTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Breaker connector lookup: succeeds only for a Line whose name starts with "CBLine".
        /// </summary>
        public static bool GetFdrGrpCbLineNode(Group gnFdrGrp, int i32CbLineIndex, out Line lnOutCbLineNode)
        {
            lnOutCbLineNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CbLineIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CbLineIndex) is Line)
            {
                Line lgCbLineNode = gnFdrGrp.GetChild(i32CbLineIndex) as Line;

                if (lgCbLineNode.Name.StartsWith("CBLine"))
                {
                    lnOutCbLineNode = lgCbLineNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The current transformer symbol is an Ellipse named with "CT."; the dot excludes "CTName"
        /// and "CTLine". Names of the form "CT1." or "CT2." do not start with "CT.", so they fail
        /// here.
        /// </summary>
        public static bool GetFdrGrpCtNode(Group gnFdrGrp, int i32CtIndex, out Ellipse enOutCtNode)
        {
            enOutCtNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CtIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CtIndex) is Ellipse)
            {
                Ellipse egCtNode = gnFdrGrp.GetChild(i32CtIndex) as Ellipse;

                if (egCtNode.Name.StartsWith("CT."))
                {
                    enOutCtNode = egCtNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Transformer label lookup: a TextNode whose name starts with "CTName".
        /// </summary>
        public static bool GetFdrGrpCtNameNode(Group gnFdrGrp, int i32CtNameIndex, out TextNode tnOutCtNameNode)
        {
            tnOutCtNameNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CtNameIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CtNameIndex) is TextNode)
            {
                TextNode tgCtNameNode = gnFdrGrp.GetChild(i32CtNameIndex) as TextNode;

                if (tgCtNameNode.Name.StartsWith("CTName"))
                {
                    tnOutCtNameNode = tgCtNameNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Transformer connector lookup: a Line whose name starts with "CTLine".
        /// </summary>
        public static bool GetFdrGrpCtLineNode(Group gnFdrGrp, int i32CtLineIndex, out Line lnOutCtLineNode)
        {
            lnOutCtLineNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32CtLineIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32CtLineIndex) is Line)
            {
                Line lgCtLineNode = gnFdrGrp.GetChild(i32CtLineIndex) as Line;

                if (lgCtLineNode.Name.StartsWith("CTLine"))
                {
                    lnOutCtLineNode = lgCtLineNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The prefix "Feeder" alone would also match "FeederName". That child is a TextNode, so
        /// the Line check is what tells the two apart.
        /// </summary>
        public static bool GetFdrGrpFdrNode(Group gnFdrGrp, int i32FdrIndex, out Line lnOutFdrNode)
        {
            lnOutFdrNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32FdrIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32FdrIndex) is Line)
            {
                Line lgFdrNode = gnFdrGrp.GetChild(i32FdrIndex) as Line;

                if (lgFdrNode.Name.StartsWith("Feeder"))
                {
                    lnOutFdrNode = lgFdrNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Feeder label lookup: a TextNode whose name starts with "FeederName".
        /// </summary>
        public static bool GetFdrGrpFdrNameNode(Group gnFdrGrp, int i32FdrNameIndex, out TextNode tnOutFdrNameNode)
        {
            tnOutFdrNameNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32FdrNameIndex))
            {
                return false;
            }

            if (gnFdrGrp.GetChild(i32FdrNameIndex) is TextNode)
            {
                TextNode tgFdrNameNode = gnFdrGrp.GetChild(i32FdrNameIndex) as TextNode;

                if (tgFdrNameNode.Name.StartsWith("FeederName"))
                {
                    tnOutFdrNameNode = tgFdrNameNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Name label of a tie group, identified by the "TieGrpName" prefix at the given position.
        /// </summary>
        public static bool GetBbGrpNameNode(Group gnTieGrp, int i32TieGrpNameIndex, out TextNode tnOutTieGrpNameNode)
        {
            tnOutTieGrpNameNode = null;

            if ((gnTieGrp == null) || (gnTieGrp.ChildCount <= i32TieGrpNameIndex))
            {
                return false;
            }

            if (gnTieGrp.GetChild(i32TieGrpNameIndex) is TextNode)
            {
                TextNode tgTieGrpNameNode = gnTieGrp.GetChild(i32TieGrpNameIndex) as TextNode;

                if (tgTieGrpNameNode.Name.StartsWith("TieGrpName"))
                {
                    tnOutTieGrpNameNode = tgTieGrpNameNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The isolator kind selects the required prefix: Iso_Type_1 needs "QZ1Switch" and
        /// Iso_Type_2 needs "QZ2Switch". Any other enum value returns false before the child is
        /// read.
        /// </summary>
        public static bool GetFdrGrpIsoNode(Group gnFdrGrp, teIsoType eIsoType, int i32IsoIndex, out Rectangle rnOutIsoNode)
        {
            rnOutIsoNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32IsoIndex))
            {
                return false;
            }

            string sTmp = null;

            switch (eIsoType)
            {
                case teIsoType.Iso_Type_1:
                    sTmp = "QZ1Switch";
                    break;

                case teIsoType.Iso_Type_2:
                    sTmp = "QZ2Switch";
                    break;

                default:
                    return false;

            }

            // Index and kind must agree. Asking for Iso_Type_2 at the position of the "QZ1Switch"
            // child returns false.
            if (gnFdrGrp.GetChild(i32IsoIndex) is Rectangle)
            {
                Rectangle rgTmp = gnFdrGrp.GetChild(i32IsoIndex) as Rectangle;

                if (rgTmp.Name.StartsWith(sTmp))
                {
                    rnOutIsoNode = rgTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Label counterpart of GetFdrGrpIsoNode, matching "QZ1Name" or "QZ2Name". An unlisted kind
        /// returns false.
        /// </summary>
        public static bool GetFdrGrpIsoNameNode(Group gnFdrGrp, teIsoType eIsoType, int i32IsoNameIndex, out TextNode tnOutIsoNameNode)
        {
            tnOutIsoNameNode = null;

            if ((gnFdrGrp == null) || (gnFdrGrp.ChildCount <= i32IsoNameIndex))
            {
                return false;
            }

            string sTmp = null;

            switch (eIsoType)
            {
                case teIsoType.Iso_Type_1:
                    sTmp = "QZ1Name";
                    break;

                case teIsoType.Iso_Type_2:
                    sTmp = "QZ2Name";
                    break;

                default:
                    return false;

            }

            if (gnFdrGrp.GetChild(i32IsoNameIndex) is TextNode)
            {
                TextNode tgTmp = gnFdrGrp.GetChild(i32IsoNameIndex) as TextNode;

                if (tgTmp.Name.StartsWith(sTmp))
                {
                    tnOutIsoNameNode = tgTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the first position in PREFIX.BB_GRP_TYPE_NAMES that the group name starts with,
        /// or -1. Unlike GetFdrGrpTypeIndex it does not look at ChildCount, so an empty group with
        /// a matching name still gets an index.
        /// </summary>
        public static int GetBbGrpTypeIndex(Group gnBbGrp)
        {
            int i32Ret = -1;

            for (int i = 0; i < PREFIX.BB_GRP_TYPE_NAMES.Length; i++)
            {
                if (gnBbGrp.Name.StartsWith(PREFIX.BB_GRP_TYPE_NAMES[i]))
                {
                    i32Ret = i;
                    break;
                }
            }

            return i32Ret;
        }

        /// <summary>
        /// Breaker lookup for busbar groups, with the same rule as the feeder version: a Rectangle
        /// whose name starts with "CB.".
        /// </summary>
        public static bool GetBBGrpCbNode(Group gnBBGrp, int i32CbIndex, out Rectangle rnOutCbNode)
        {
            rnOutCbNode = null;

            if ((gnBBGrp == null) || (gnBBGrp.ChildCount <= i32CbIndex))
            {
                return false;
            }

            if (gnBBGrp.GetChild(i32CbIndex) is Rectangle)
            {
                Rectangle gnCbNode = gnBBGrp.GetChild(i32CbIndex) as Rectangle;

                if (gnCbNode.Name.StartsWith("CB."))
                {
                    rnOutCbNode = gnCbNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Breaker connector in a busbar group: a Line whose name starts with "CBLine".
        /// </summary>
        public static bool GetBbGrpCbLineNode(Group gnBbGrp, int i32CbLineIndex, out Line lnOutCbLineNode)
        {
            lnOutCbLineNode = null;

            if ((gnBbGrp == null) || (gnBbGrp.ChildCount <= i32CbLineIndex))
            {
                return false;
            }

            if (gnBbGrp.GetChild(i32CbLineIndex) is Line)
            {
                Line lgCbLineNode = gnBbGrp.GetChild(i32CbLineIndex) as Line;

                if (lgCbLineNode.Name.StartsWith("CBLine"))
                {
                    lnOutCbLineNode = lgCbLineNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Busbar groups can hold two current transformers, told apart by the prefixes "CT1." and
        /// "CT2.". The dot keeps "CT1Line" and "CT1Name" from matching.
        /// </summary>
        public static bool GetBbGrpCtNode(Group gnBbGrpNode, teBbCtType eBbCtType, int i32BbCtIndex, out Ellipse enOutBbCtNode)
        {
            enOutBbCtNode = null;

            if ((gnBbGrpNode == null) || (gnBbGrpNode.ChildCount <= i32BbCtIndex))
            {
                return false;
            }

            string sTmp = null;

            switch (eBbCtType)
            {
                case teBbCtType.Bb_Ct_Type_1:
                   sTmp = "CT1.";
                    break;

                case teBbCtType.Bb_Ct_Type_2:
                    sTmp = "CT2.";
                    break;

                default:
                    return false;

            }

            if (gnBbGrpNode.GetChild(i32BbCtIndex) is Ellipse)
            {
                Ellipse egCtNode = gnBbGrpNode.GetChild(i32BbCtIndex) as Ellipse;

                if (egCtNode.Name.StartsWith(sTmp))
                {
                    enOutBbCtNode = egCtNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Connector for the chosen transformer: a Line starting with "CT1Line" for type 1 or
        /// "CT2Line" for type 2.
        /// </summary>
        public static bool GetBbGrpCtLineNode(Group gnBbGrp, teBbCtType eBbCtType, int i32CtLineIndex, out Line lnOutCtLineNode)
        {
            lnOutCtLineNode = null;

            if ((gnBbGrp == null) || (gnBbGrp.ChildCount <= i32CtLineIndex))
            {
                return false;
            }

            string sTmp = null;

            switch (eBbCtType)
            {
                case teBbCtType.Bb_Ct_Type_1:
                    sTmp = "CT1Line";
                    break;

                case teBbCtType.Bb_Ct_Type_2:
                    sTmp = "CT2Line";
                    break;
            }

            if (gnBbGrp.GetChild(i32CtLineIndex) is Line)
            {
                Line lgCtLineNode = gnBbGrp.GetChild(i32CtLineIndex) as Line;

                if (lgCtLineNode.Name.StartsWith(sTmp))
                {
                    lnOutCtLineNode = lgCtLineNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Label for the chosen transformer: "CT1Name" or "CT2Name". Any other kind returns false.
        /// </summary>
        public static bool GetBbGrpCtNameNode(Group gnBbGrp, teBbCtType eBbCtType, int i32CtNameIndex, out TextNode tnOutCtNameNode)
        {
            tnOutCtNameNode = null;

            if ((gnBbGrp == null) || (gnBbGrp.ChildCount <= i32CtNameIndex))
            {
                return false;
            }
            string sTmp = null;

            switch (eBbCtType)
            {
                case teBbCtType.Bb_Ct_Type_1:
                    sTmp = "CT1Name";
                    break;

                case teBbCtType.Bb_Ct_Type_2:
                    sTmp = "CT2Name";
                    break;

                default:
                    return false;

            }

            if (gnBbGrp.GetChild(i32CtNameIndex) is TextNode)
            {
                TextNode tgCtNameNode = gnBbGrp.GetChild(i32CtNameIndex) as TextNode;

                if (tgCtNameNode.Name.StartsWith(sTmp))
                {
                    tnOutCtNameNode = tgCtNameNode;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Breaker label in a busbar group: a TextNode starting with "CBName" at the given
        /// position.
        /// </summary>
        public static bool GetBBGrpCbNameNode(Group gnBBGrp, int i32CbNameIndex, out TextNode tnOutCbNameNode)
        {
            tnOutCbNameNode = null;

            if ((gnBBGrp == null) || (gnBBGrp.ChildCount <= i32CbNameIndex))
            {
                return false;
            }

            if (gnBBGrp.GetChild(i32CbNameIndex) is TextNode)
            {
                TextNode tgTnTmp = gnBBGrp.GetChild(i32CbNameIndex) as TextNode;

                if (tgTnTmp.Name.StartsWith("CBName"))
                {
                    tnOutCbNameNode = tgTnTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Uses the same prefixes as the feeder isolator lookup, so isolator children carry the
        /// same names in both group kinds.
        /// </summary>
        public static bool GetBbGrpIsoNode(Group gnBbGrpNode, teIsoType eBbIsoType, int i32BbIsoIndex, out Rectangle rnOutBbIsoNode)
        {
            rnOutBbIsoNode = null;

            if ((gnBbGrpNode == null) || (gnBbGrpNode.ChildCount <= i32BbIsoIndex))
            {
                return false;
            }
            string sTmp = null;

            switch (eBbIsoType)
            {
                case teIsoType.Iso_Type_1:
                    sTmp = "QZ1Switch";
                    break;

                case teIsoType.Iso_Type_2:
                    sTmp = "QZ2Switch";
                    break;

                default:
                    return false;

            }
            if (gnBbGrpNode.GetChild(i32BbIsoIndex) is Rectangle)
            {
                Rectangle rgTmp = gnBbGrpNode.GetChild(i32BbIsoIndex) as Rectangle;

                if (rgTmp.Name.StartsWith(sTmp))
                {
                    rnOutBbIsoNode = rgTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Isolator label in a busbar group: "QZ1Name" or "QZ2Name", chosen by the isolator kind.
        /// </summary>
        public static bool GetBbGrpIsoNameNode(Group gnBbGrpNode, teIsoType eBbIsoType, int i32BbIsoIndex, out TextNode tnOutBbIsoNameNode)
        {
            tnOutBbIsoNameNode = null;

            if ((gnBbGrpNode == null) || (gnBbGrpNode.ChildCount <= i32BbIsoIndex))
            {
                return false;
            }
            string sTmp = null;

            switch (eBbIsoType)
            {
                case teIsoType.Iso_Type_1:
                    sTmp = "QZ1Name";
                    break;

                case teIsoType.Iso_Type_2:
                    sTmp = "QZ2Name";
                    break;

                default:
                    return false;
            }

            if (gnBbGrpNode.GetChild(i32BbIsoIndex) is TextNode)
            {
                TextNode tgTnTmp = gnBbGrpNode.GetChild(i32BbIsoIndex) as TextNode;

                if (tgTnTmp.Name.StartsWith(sTmp))
                {
                    tnOutBbIsoNameNode = tgTnTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The busbar must have exactly two children. With one or three children the lookup fails
        /// even if the label sits at position 0.
        /// </summary>
        public static bool GetBbNameNode(Group gnBusbarNode, out TextNode tnOutBbNameNode)
        {
            tnOutBbNameNode = null;

            if ((gnBusbarNode == null) || (gnBusbarNode.ChildCount != 2))
            {
                return false;
            }

            if (gnBusbarNode.GetChild(BB_NAME_NODE_INDEX) is TextNode)
            {
                TextNode tgTnTmp = gnBusbarNode.GetChild(BB_NAME_NODE_INDEX) as TextNode;

                if (tgTnTmp.Name.StartsWith("BBName"))
                {
                    tnOutBbNameNode = tgTnTmp;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The line counterpart of GetBbNameNode, with the same two-child rule. It succeeds only
        /// for a Line named "BBLine..." at position 1.
        /// </summary>
        public static bool GetBbLineNode(Group gnBusbarNode, out Line lnOutBbLineNode)
        {
            lnOutBbLineNode = null;

            if ((gnBusbarNode == null) || (gnBusbarNode.ChildCount != 2))
            {
                return false;
            }

            if (gnBusbarNode.GetChild(BB_LINE_NODE_INDEX) is Line)
            {
                Line lnLn = gnBusbarNode.GetChild(BB_LINE_NODE_INDEX) as Line;

                if (lnLn.Name.StartsWith("BBLine"))
                {
                    lnOutBbLineNode = lnLn;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Classifies a feeder group by how many isolators its layout contains. The answer comes
        /// from the position its name takes in PREFIX.FDR_GRP_TYPE_NAMES.
        /// </summary>
        public static teFdrGrpIsoGrpType GetFdrGrpIsoType(Group gnFdrGrp)
        {
            if (gnFdrGrp == null)
            {
                return teFdrGrpIsoGrpType.NoIsolatorPresent;
            }

            int i32FdrGrpTypeIndex = GetFdrGrpTypeIndex(gnFdrGrp);
            teFdrGrpIsoGrpType eFdrGrpIsoGrpType = teFdrGrpIsoGrpType.NoIsolatorPresent;

            // Positions fall into three sets. Positions 0, 1, 8 and 9 have no isolator; 2, 3, 10
            // and 11 have one; 4 to 7 and 12 to 15 have two. A name matching entry 10 gives
            // SingleIsolatorGrp, while -1 (no match or an empty group) takes the default.
            switch (i32FdrGrpTypeIndex)
            {
                case 0:
                case 1:
                case 8:
                case 9:
                    eFdrGrpIsoGrpType = teFdrGrpIsoGrpType.NoIsolatorPresent;   
                    break;

                case 2:
                case 3:
                case 10:
                case 11:
                    eFdrGrpIsoGrpType = teFdrGrpIsoGrpType.SingleIsolatorGrp;
                    break;

                case 4:
                case 5:
                case 6:
                case 7:
                case 12:
                case 13:
                case 14:
                case 15:
                    eFdrGrpIsoGrpType = teFdrGrpIsoGrpType.DoubleIsolatorGrp;
                    break;

                default:
                    eFdrGrpIsoGrpType = teFdrGrpIsoGrpType.NoIsolatorPresent;
                    break;
            }

            return eFdrGrpIsoGrpType;
        }

        /// <summary>
        /// Unlike the feeder version, this compares only the first two prefixes. Entry 0 means one
        /// isolator and entry 1 means none. Every other name, including one that matches no prefix
        /// at all, is treated as having two.
        /// </summary>
        public static teBbIsoGrpType GetBbGrpIsoType(Group gnBbGrpNode)
        {
            if (gnBbGrpNode == null)
            {
                return teBbIsoGrpType.NoIsolatorPresent;
            }

            teBbIsoGrpType eBbIsoGrpType = teBbIsoGrpType.NoIsolatorPresent;

            if (gnBbGrpNode.Name.StartsWith(PREFIX.BB_GRP_TYPE_NAMES[0]))
            {
                eBbIsoGrpType = teBbIsoGrpType.SingleIsolatorGrp;
            }
            else if (gnBbGrpNode.Name.StartsWith(PREFIX.BB_GRP_TYPE_NAMES[1]))
            {
                eBbIsoGrpType = teBbIsoGrpType.NoIsolatorPresent;
            }
            else
            {
                eBbIsoGrpType = teBbIsoGrpType.DoubleIsolatorGrp;
            }

            return eBbIsoGrpType;
        }
    }

}
