/*
 * Lists the outcomes of a disclaimer dialog: accepted, declined or none.
 */
namespace Studio.View.Module.Security.Dialogs
{
    public enum DisclaimerDialogResult
    {
        Accepted,
        Declined,
        None
    }
}
