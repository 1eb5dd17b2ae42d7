/*
 * A cancellable background task that exposes its result, the user's choice and a message. It
 * raises events when the message changes and when it waits for the user.
 */
using System;

namespace TORVATRA.Driver.Workers.Interface
{
    public interface IBackgroundOperation
    {
        bool Result { get; }

        bool CancellationPending { get; }

        bool ChoiceResult { get; }

        string Message { get; }
		event EventHandler<MessageChangedEventArgs> MessageChanged;
		event EventHandler WaitingForUserChoice;
		
		
        void Cancel();
    }
}
