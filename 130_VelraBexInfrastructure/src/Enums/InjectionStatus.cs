namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// State of the sampled-value sender; the values are the sender's status codes.
    /// </summary>
    public enum InjectionStatus
    {
        NotInitialized = 0x000,
        SendError = 0x001,
        Idle = 0x002,
        SendingGeneratedSamples = 0x003,
        LoadingFile = 0x004,
        SendingSamplesFromFile = 0x005,
        SendingInit = 0x006
    }
}
