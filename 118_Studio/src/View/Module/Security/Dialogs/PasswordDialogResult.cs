/*
 * Lists how a password dialog ended: OK, Cancel, the close button, or none.
 */
namespace Studio.View.Module.Security.Dialogs
{
    public enum PasswordDialogResult
    {
        None,
        OKClicked,
        CancelClicked,
        CloseClicked
    }
}
