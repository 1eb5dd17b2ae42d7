using Studio.View.Module.Device;

namespace Studio.View.Module.Courier.Documents.Dialogs
{
    /// <summary>
    /// The choices of the menu-text send dialog that its presenter reads.
    /// </summary>
    public interface IDialogMenuUploadView : IDialogUploadView
    {
        /// <summary>
        /// Number of the chosen parallel port (1 for LPT1), 0 when none is chosen.
        /// </summary>
        int GetSelectedLPTPort();

        /// <summary>
        /// Language block (1 to 4) the menu text goes into, 0 when none is chosen.
        /// </summary>
        int GetSelectedLanguageBlock();
    }
}
