namespace VelraBex.Infrastructure.Domain.VirtualInjection
{
    public enum InjectionMessageType
    {
        AdapterError,
        LibraryError,
        NpfDeviceDriverStarted,
        SendingFrequencyUpdated,
        VirtualInjectionChannelSelectedAsDuplicated,
        VirtualInjectionChannelUpdated,
        VirtualInjectionInitialized,
        VirtualInjectionRestarted,
        VirtualInjectionStarted,
        VirtualInjectionStopped
    }
}
