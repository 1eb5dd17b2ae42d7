/*
 * Defines two busbar CT types and two isolator types, each numbered from 1, so a zero value
 * matches neither member.
 */
using Syncfusion.Windows.Forms.Diagram;

using MelbeZo.Communication_Settings;
using MelbeZo.Scheme_Editor;
using MelbeZo.Globals;
using Courier_Wrapper;
using MelbeZo.Cyber_Security;

namespace Diagram_Wrapper
{
    public enum teBbCtType
    {
        Bb_Ct_Type_1 = 1,
        Bb_Ct_Type_2
    }

    public enum teIsoType
    {
        Iso_Type_1 = 1,
        Iso_Type_2
    }
}
