using System.Globalization;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// What the update library and the agent's services ask of the agent's main window.
    /// </summary>
    public interface ISesuMainWindow
    {
        bool IsBackgroundCheckForUpdatesAllowed();

        /// <summary>
        /// Starts the downloads that may run without asking; false when there was none to start.
        /// </summary>
        bool StartAllImplicitAllowedDownloads();

        CultureInfo GetPreferredGuiCulture();

        void UnhideTestTab();

        void SetForceHide(bool forceHide);

        void ShowAbout();

        void CheckAgainForUpdates();

        void ShowWindow(bool show);
    }
}
