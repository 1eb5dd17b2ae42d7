/*
 * Event data for Command.Action. It carries the command's name, the object that triggered it and
 * that trigger's event arguments, all fixed at construction.
 */
using System;

namespace Studio.Infrastructure
{
    public class CommandEventArgs : EventArgs
    {
        private EventArgs mEventArgs;
        private string mCommandName;
        private object mInvoker;

        public CommandEventArgs(string name, object invoker, EventArgs eventArgs)
        {
            this.mInvoker = invoker;
            this.mCommandName = name;
            this.mEventArgs = eventArgs;
        }

        /// <summary>
        /// The original sender: a control, a tool strip item, or the command itself when Execute()
        /// is called without arguments.
        /// </summary>
        public object Invoker
        {
            get
            {
                return mInvoker;
            }
            
        }
        
        public string CommandName
        {
            get
            {
                return mCommandName;
            }
            
        }

        public EventArgs EventArguments
        {
            get
            {
                return mEventArgs;
            }
        }
    }
}
