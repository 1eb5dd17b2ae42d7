/*
 * Lists three modes for the diagram view; Idle is explicitly zero, so a default value reads as
 * Idle.
 */
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using Syncfusion.Windows.Forms.Diagram;

using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Syncfusion.Windows.Forms.Diagram.Scheme_Validation;
using Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic;
using PollTimer;



namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
    internal enum teActiveSchemeMode
    {
        Idle = 0,
        SchemeEditorMode,
        DynamicSynopticMode
    }
}
