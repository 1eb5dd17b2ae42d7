namespace Lorvenia.MVVM.Messages
{
    /// <summary>
    /// Asks the project given as payload to close.
    /// </summary>
    public class CloseActiveProjectMessage
    {
        public CloseActiveProjectMessage(object payload)
        {
            Payload = payload;
        }

        public object Payload { get; }
    }
}
