using System;

using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Syncfusion.Windows.Forms.Diagram;
using System.Windows.Forms;
using System.Drawing;

using MelbeZo.Globals;



namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
    /// <summary>
    /// Caches the drawing elements of one feeder group so that live status can recolour them
    /// without searching the diagram again.
    /// </summary>
    internal struct tstFdrGrpNodes
    {
        // Diagram Object
        public Group gnFdrGrpNode;

        // Rectangle Node
        public Rectangle rnCbNode;
        /// <summary>
        /// Each symbol is paired with its connecting line so that the two can be coloured together.
        /// </summary>
        public Line lnCbLineNode;
        // Ellipse Nodes
        public Ellipse enCtNode;
        public Line lnCtLineNode;
        // Rectangle Node
        public Rectangle rnIso1Node;
        // Rectangle Node
        public Rectangle rnIso2Node;
        // Line Node
        public Line lnFdrNode;

        // variable to identify ascending and descending feeder
        public Boolean boIsFdrAscWithP746;

        /// <summary>
        /// Kept as an integer rather than the enum type; the value must still match a feeder group
        /// type.
        /// </summary>
        public Int32 i32FdrGrpType;

        public tstCtNode stCtInfoNode;
    }

    /// <summary>
    /// Tie group with two CTs, one on each side, hence two ellipse nodes and their lines.
    /// </summary>
    internal struct tstBbGrpNodes
    {
        // Diagram Object
        public Group gnBbGrpNode;

        // Ellipse Nodes
        public Ellipse enCt1Node;
        public Line lnCt1LineNode;
        public Ellipse enCt2Node;
        public Line lnCt2LineNode;

        // Rectangle Node
        public Rectangle rnCbNode;
        public Line lnCbLineNode;
        // Rectangle Node
        public Rectangle rnIso1SwtNode;
        // Rectangle Node
        public Rectangle rnIso2SwtNode;

        /// <summary>
        /// One entry per CT of the tie group; the array is null until it is allocated.
        /// </summary>
        public tstCtNode[] stCtInfoNodes;

        public Boolean boIsTieGrpAscWithP746;
    }

    internal struct tstCtNode
    {
        /// <summary>
        /// One list item per phase current (Ia, Ib, Ic) and neutral (In), plus the CT primary
        /// value.
        /// </summary>
        public ListViewItem lvItmCtIaInfo;
        public ListViewItem lvItmCtIbInfo;
        public ListViewItem lvItmCtIcInfo;
        public ListViewItem lvItmCtInInfo;

        public ListViewItem lvItmCtPrimaryInfo;
    }

    /// <summary>
    /// Live state of each element of a tie group; gBusbarCtState holds one entry per CT and is null
    /// until allocated.
    /// </summary>
    internal struct tstBbGrpNodesState
    {
        // Bus coupler State
        public teBusCouplerState gBusCouplerState;

        // Busbar CT State
        public teCtState[] gBusbarCtState;

        // Busbar ISO-1 State
        public teIsoState gBusbarIso1State;

        // Busbar ISO-2 State
        public teIsoState gBusbarIso2State;
    }
}
