namespace Melrovex.Common
{
    /// <summary>
    /// How a client shows a message of the data-model service.
    /// </summary>
    public enum ServiceMessageImportance
    {
        None,
        Normal,
        Important,
        Info,
        Message,
        Debug,
        Alert,
        Warning,
        Error
    }
}
