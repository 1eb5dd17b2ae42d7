namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// The user interface texts by name.
    /// </summary>
    public static class LocalizedText
    {
        private static string Get(string key)
        {
            return Localizer.Localizer.GetString(key);
        }

        public static string NotifySystrayAbout => Get("NotifySystrayAbout");
        public static string NotifySystrayOpenSesu => Get("NotifySystrayOpenSesu");
        public static string NotifySystrayShowNotificationsSettings => Get("NotifySystrayShowNotificationsSettings");
        public static string NotifySystrayPrefix => Get("NotifySystrayPrefix");
        public static string NotifySystrayDownloading => Get("NotifySystrayDownloading");
        public static string NotifySystrayAvailable => Get("NotifySystrayAvailable");
        public static string NotifySystrayAvailableCritical => Get("NotifySystrayAvailableCritical");
        public static string CriticalUpdate => Get("CriticalUpdate");
        public static string General_Products => Get("General_Products");
        public static string Settings_UpdateFilterSecurity => Get("Settings_UpdateFilterSecurity");
        public static string ImplicitDownloadStopped => Get("ImplicitDownloadStopped");
        public static string DiskUnavailable => Get("DiskUnavailable");
        public static string NotPlausibleFreeSpace => Get("NotPlausibleFreeSpace");
        public static string ConfirmResetAll => Get("ConfirmResetAll");

        public static string General_Impact() => Get("General_Impact");
        public static string General_Language() => Get("General_Language");
        public static string General_ManagedProducts() => Get("General_ManagedProducts");
        public static string General_NotAvailable() => Get("General_NotAvailable");
        public static string General_Updates() => Get("General_Updates");
        public static string General_Notifications() => Get("General_Notifications");
        public static string General_Downloads() => Get("General_Downloads");
        public static string General_DiskCache() => Get("General_DiskCache");
        public static string General_Proxy() => Get("General_Proxy");
        public static string General_UpdateHistory() => Get("General_UpdateHistory");
        public static string General_Log() => Get("General_Log");
        public static string General_About() => Get("General_About");
    }
}
