using System;
using System.Collections.Generic;
using System.Reflection;

namespace Studio.Tools.CCT.View.Commands
{
    /// <summary>
    /// The commands of the curve tool by name; executing one calls every registered handler of that name.
    /// </summary>
    public static class CommandManager
    {
        public class Command : ICommand
        {
            internal readonly List<KeyValuePair<object, MethodInfo>> Handlers = new List<KeyValuePair<object, MethodInfo>>();

            public Command(string name) { Name = name; }

            public string Name { get; private set; }

            public void Execute()
            {
                foreach (KeyValuePair<object, MethodInfo> handler in Handlers.ToArray())
                    handler.Value.Invoke(handler.Key, new object[] { this, EventArgs.Empty });
            }
        }

        public class CommandCollection
        {
            private readonly Dictionary<string, Command> mCommands = new Dictionary<string, Command>();

            public Command this[string name]
            {
                get
                {
                    Command command;
                    if (!mCommands.TryGetValue(name, out command))
                    {
                        command = new Command(name);
                        mCommands.Add(name, command);
                    }
                    return command;
                }
            }
        }

        public static readonly CommandCollection Commands = new CommandCollection();

        /// <summary>
        /// Registers each public method of the object marked with [CommandHandler].
        /// </summary>
        public static void RegisterHandlers(object routine)
        {
            foreach (MethodInfo method in routine.GetType().GetMethods())
            {
                foreach (CommandHandlerAttribute attribute in method.GetCustomAttributes(typeof(CommandHandlerAttribute), true))
                    Commands[attribute.CommandName].Handlers.Add(new KeyValuePair<object, MethodInfo>(routine, method));
            }
        }
    }
}
