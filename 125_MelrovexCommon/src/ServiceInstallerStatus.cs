namespace Melrovex.Common
{
    /// <summary>
    /// Result of installing a Windows service.
    /// </summary>
    public enum ServiceInstallerStatus
    {
        NotInstalled
    }
}
