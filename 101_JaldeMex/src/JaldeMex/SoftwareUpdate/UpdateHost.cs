using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate.ViewModels.MainBody;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Brings the results of the update checks to the user: the updates tab and the tray icon.
    /// </summary>
    public sealed class UpdateHost
    {
        private static readonly UpdateHost instance = new UpdateHost();

        private UpdateHost()
        {
        }

        public static UpdateHost GetInstance()
        {
            return instance;
        }

        /// <summary>
        /// The forced update shown to the user, when the last check found one.
        /// </summary>
        public ForcedUpdateViewModel ForcedUpdate { get; } = new ForcedUpdateViewModel();

        /// <summary>
        /// True while the user has not yet looked at the last notification.
        /// </summary>
        public bool IsNotificationPending { get; private set; }

        /// <summary>
        /// Shows the available updates again (run on the UI thread).
        /// </summary>
        public void RefreshUpdates()
        {
            TabUpdatesViewModel.GetInstance().UpdatesAvailable.Refresh();
            TrayIconManager.UpdateTrayIconState();
        }

        /// <summary>
        /// Shows the updates and, for an update notice, marks it pending and with showWindow opens
        /// the main window (run on the UI thread).
        /// </summary>
        public void Inform(InformOnUpdateKind kind, bool showWindow)
        {
            Global.Log.Info("Inform: " + kind);
            RefreshUpdates();
            ISesuUpdate forced = UpdateManager.GetForcedUpdateFromCollection(UpdateManager.AvailableUpdates);
            if (forced != null)
            {
                ForcedUpdate.LoadForcedUpdate(forced);
                showWindow = true;
            }
            ISesuUpdate automatic = UpdateManager.GetAutomaticUpdateFromCollection(UpdateManager.AvailableUpdates);
            if (automatic != null)
            {
                // The encrypted copy is made next to the download and its hash kept for the installation.
                RegistryUtilities.WriteSettingToRegistry(StringTable.Registry_AutomaticUpdateHash, ForcedUpdateHelper.PrepareAutomaticUpdate(UpdateManagerPersistent.GetUpdateHistory(automatic)));
            }
            if (kind != InformOnUpdateKind.DoNotInform && kind != InformOnUpdateKind.TrayIconClicked && UpdateManager.AvailableUpdates.Count > 0)
            {
                IsNotificationPending = true;
                if (showWindow && LaunchManager.GetMainWindow() != null)
                {
                    LaunchManager.GetMainWindow().ShowWindow(true);
                }
            }
        }

        public void ClearNotification()
        {
            IsNotificationPending = false;
        }
    }
}
