namespace Studio.Data.Model.Configuration.Comtrade.FileFormats
{
    /// <summary>
    /// Result codes of the COMTRADE file operations.
    /// </summary>
    public enum ErrorCodeEnum
    {
        OK = 0,
        NOT_SUPPORTED
    }
}
