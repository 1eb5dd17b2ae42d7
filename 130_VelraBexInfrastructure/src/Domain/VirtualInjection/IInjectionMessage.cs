namespace VelraBex.Infrastructure.Domain.VirtualInjection
{
    public interface IInjectionMessage
    {
        bool Success { get; }
        InjectionMessageType MessageType { get; }
        string ExternalMessage { get; }
    }
}
