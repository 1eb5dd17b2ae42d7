namespace Lorvenia.MVVM.Communication
{
    /// <summary>
    /// A recipient registered for a message.
    /// </summary>
    public abstract class ActionDetails
    {
        protected ActionDetails(object target)
        {
            Target = target;
        }

        public object Target { get; }
    }
}
