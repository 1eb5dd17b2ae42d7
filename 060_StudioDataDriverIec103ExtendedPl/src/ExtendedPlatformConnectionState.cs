namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    /// <summary>
    /// The SFTP link state that the dispatcher reports (SFTPgetConnectionState).
    /// </summary>
    public enum ExtendedPlatformConnectionState
    {
        Closed = 1,
        Established = 2
    }
}
