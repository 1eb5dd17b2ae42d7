/*
 * Pairs a diagram Group node with its classification for busbars, feeder groups and tie groups;
 * the feeder record also keeps the feeder line and both isolator line nodes.
 */
using System;
using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Syncfusion.Windows.Forms.Diagram;
using System.Windows.Forms;

using MelbeZo.Globals;



namespace Syncfusion.Windows.Forms.Diagram.Scheme_Validation
{
    internal struct tstBusbarInfo
    {
        public Group gnBusbarNode;
        public Int32 gBbAsc;
    }

    internal struct tstFdrGrpInfo
    {
        public Group gnFdrGrpNode;
        public teFdrGrpIsoGrpType eFdrGrpIsoType;

        public Line lnFdrNode;
        public Line lnIso1LineNode;
        public Line lnIso2LineNode;
    }

    internal struct tstTieGrpInfo
    {
        public Group gnTieGrpNode;
        public teBbIsoGrpType eTieGrpIsoType;
    }
}
