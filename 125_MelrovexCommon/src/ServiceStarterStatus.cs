namespace Melrovex.Common
{
    /// <summary>
    /// Result of starting a Windows service through the service admin tool; the values are the tool's exit codes.
    /// </summary>
    public enum ServiceStarterStatus
    {
        Success = 0,
        AdminToolNotFound,
        AdminToolExecutionErrors,
        AdminToolInvalidArguments,
        AdminToolInvalidCredentials,
        Unknown
    }
}
