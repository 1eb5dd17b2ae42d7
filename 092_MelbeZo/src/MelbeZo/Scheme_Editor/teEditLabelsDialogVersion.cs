/*
 * Lists the layouts of a label-editing dialog, one per feeder-group, tie-group or busbar shape,
 * numbered from zero in declaration order.
 */
using System.Windows.Forms;
using MelbeZo.Globals;
using Syncfusion.Windows.Forms.Diagram.Controls;
namespace MelbeZo.Scheme_Editor
{
    public enum teEditLabelsDialogVersion
    {
        FdrGrpNoIsolator = 0,
        FdrGrp1Isolator,
        FdrGrp2Isolators,
        TieGrp1Isolator,
        TieGrp1CB,
        TieGrp2Isolators1CB,
        TieGrp2Isolators1CB1CT,
        TieGrp2Isolators1CB2CT,
        Busbar
    }
}
