namespace VelraBex.Common.Utils
{
    /// <summary>
    /// Start types of a Windows service, as the registry's Start value holds them.
    /// </summary>
    public enum Win32ServiceStartTypes
    {
        SERVICE_BOOT_START = 0,
        SERVICE_SYSTEM_START = 1,
        SERVICE_AUTO_START = 2,
        SERVICE_DEMAND_START = 3,
        SERVICE_DISABLED = 4
    }
}
