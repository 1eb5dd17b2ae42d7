/*
 * Dialog exit reasons: eOkButtonClk is zero and eOtherReasonh is one.
 */
namespace Studio.Tools.CCT.View.FormulaView
{
    public enum eFormulaNameDialogExitReason
    {
        eOkButtonClk = 0,
        eOtherReasonh
    }
}
