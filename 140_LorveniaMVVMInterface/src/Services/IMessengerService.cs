using System;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IMessengerService
    {
        void Register<TMessage>(object recipient, Action<TMessage> action);

        void Unregister<TMessage>(object recipient);

        void Send<TMessage>(TMessage args);
    }
}
