using System;

namespace Studio.Tools.CCT.View.Commands
{
    /// <summary>
    /// Marks a public method (object sender, EventArgs args) that runs when the named command executes.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandHandlerAttribute : Attribute
    {
        public CommandHandlerAttribute(string commandName)
        {
            CommandName = commandName;
        }

        public string CommandName { get; private set; }
    }
}
