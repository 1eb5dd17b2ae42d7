using System;

namespace Lorvenia.MVVM.Communication
{
    /// <summary>
    /// A recipient and the action it runs for a message of type T.
    /// </summary>
    public class ActionDetails<T> : ActionDetails
    {
        private readonly Action<T> _action;

        public ActionDetails(object target, Action<T> action) : base(target)
        {
            _action = action;
        }

        public void ExecuteWithObject(T args)
        {
            _action(args);
        }
    }
}
