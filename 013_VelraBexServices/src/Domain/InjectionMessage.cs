/*
 * Immutable result of an injection step: a success flag, a message type and an optional text.
 */
using VelraBex.Infrastructure.Domain.VirtualInjection;

namespace VelraBex.Services.Domain
{
    public class InjectionMessage : IInjectionMessage
    {
        public InjectionMessage(bool success, InjectionMessageType messageType)
        {
            Success = success;
            MessageType = messageType;
        }

        /// <summary>
        /// ExternalMessage stays null when the two-argument constructor is used.
        /// </summary>
        public InjectionMessage(bool success, InjectionMessageType messageType, string message) : this(success, messageType)
        {
            ExternalMessage = message;
        }

        public string ExternalMessage { get; }

        public InjectionMessageType MessageType { get; }

        public bool Success { get; }
    }
}
