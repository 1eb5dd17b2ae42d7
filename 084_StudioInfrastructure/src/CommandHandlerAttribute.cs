/*
 * Marks a method as a handler for the named command. AllowMultiple lets one method serve several
 * commands, and CommandManager.RegisterHandlers reads each attribute.
 */
using System;

namespace Studio.Infrastructure
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandHandlerAttribute : Attribute
    {
        private String mCommandName;

        public CommandHandlerAttribute(string commandName)
        {
            this.mCommandName = commandName;
        }

        public string CommandName
        {
            get
            {
                return this.mCommandName;
            }
        }
    }
}
