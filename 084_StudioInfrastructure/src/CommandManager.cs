/*
 * Keeps a global registry of named commands and, for each name, a list of handler methods found by
 * reflection. GetCommand and RegisterHandlers create a command on first use and subscribe
 * OnCommandAction to its Action event. Triggering a command therefore invokes every method
 * registered for its name, in registration order, with the sender and the CommandEventArgs.
 * UnregisterHandlers marks a routine's methods and strips them from their lists. Both dictionaries
 * are static and shared by all callers.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Studio.Logger;

namespace Studio.Infrastructure
{
    public static class CommandManager
    {
        /// <summary>
        /// Holds an entry for exactly the names in Commands, because RegisterCommand is the only
        /// place that adds to either.
        /// </summary>
        private static readonly Dictionary<string, List<CommandHandlerInfo>>
            Handlers = new Dictionary<string, List<CommandHandlerInfo>>();

        private readonly static CommandCollection
            Commands = new CommandCollection();

        /// <summary>
        /// Never returns null: an unknown name creates and registers a new command with an empty
        /// handler list.
        /// </summary>
        public static Command GetCommand(string name)
        {
            if (Commands.Contains(name) == false)            
                RegisterCommand(new Command(name));


            return Commands[name];
        }

        private static void RegisterCommand(Command command)
        {
            Commands.Add(command);
            Handlers.Add(command.Name, new List<CommandHandlerInfo>());
            // Subscribed once per command, at registration.
            command.Action += OnCommandAction;
        }

        private static void OnCommandAction(object sender, CommandEventArgs e)
        {
            // No handlers for this command
            if (Handlers.ContainsKey(e.CommandName) == false)
                return;

            List<CommandHandlerInfo> commandHandlersInfo = Handlers[e.CommandName];

            // Reflection wraps a handler's own exception in TargetInvocationException, which the
            // general catch logs. An InvalidOperationException caught silently comes from the loop
            // itself, for example when a handler changes this command's handler list while it
            // runs. Either way, the remaining handlers are skipped.
            try
            {
                foreach (CommandHandlerInfo commandHandlerInfo in commandHandlersInfo)
                {
                    // Handlers receive the invoker as sender, not the Command, plus the
                    // CommandEventArgs, so their parameters must accept (object,
                    // CommandEventArgs).
                    object[] parameters = { sender, e };
                    commandHandlerInfo.MethodInfo.Invoke(commandHandlerInfo.MethodObject, parameters);
                }
            }
            catch (InvalidOperationException)
            {
            }
            catch (Exception exc)
            {
                Studio.Logger.EventLogger.Instance.WriteException(exc);
            }
        }

        /// <summary>
        /// Scans the routine's public methods, including inherited ones, and each CommandHandler
        /// attribute adds one entry, so calling this twice for the same object registers its
        /// handlers twice. Example: a method tagged for "Open" and "Save" adds one entry to each
        /// list and creates either command if it is missing.
        /// </summary>
        public static void RegisterHandlers(object routine)
        {
            MethodInfo[] methodsInfo = routine.GetType().GetMethods();

            foreach (MethodInfo methodInfo in methodsInfo)
            {
                CommandHandlerAttribute[] attributes =
                    methodInfo.GetCustomAttributes(typeof(CommandHandlerAttribute), true) as CommandHandlerAttribute[];

                if (attributes == null) continue;
                foreach (CommandHandlerAttribute attr in attributes)
                {
                    CommandHandlerInfo info = new CommandHandlerInfo(methodInfo, routine);
                    if (Handlers.ContainsKey(attr.CommandName) == false)
                    {
                        RegisterCommand(new Command(attr.CommandName));
                    }

                    Handlers[attr.CommandName].Add(info);
                }
            }
        }

        /// <summary>
        /// Необходимость в отмене регистрации может возникнуть при закрытии модулей.
        /// </summary>
        /// <param name="routine">Модуль, регистрацию методов которого надо отменить.</param>
        public static void UnregisterHandlers(object routine)
        {
            // Each attributed command name must already be registered, because the Handlers lookup
            // throws KeyNotFoundException for an unknown name. Per attribute, only the first entry
            // matching this method and object is marked.
            MethodInfo[] methodsInfo = routine.GetType().GetMethods();

            foreach (MethodInfo methodInfo in methodsInfo)
            {
                CommandHandlerAttribute[] attributes =
                    methodInfo.GetCustomAttributes(typeof(CommandHandlerAttribute), true) as CommandHandlerAttribute[];

                if (attributes == null) continue;
                foreach (CommandHandlerAttribute attr in attributes)
                {
                    CommandHandlerInfo info = FindByAttr(Handlers[attr.CommandName], methodInfo, routine);
                    if(info != null)
                        info.IsNotNeeded = true;
                    RemoveNotNecessaryHandlers(attr.CommandName);
                }
            }
        }

        private static void RemoveNotNecessaryHandlers(string commandName)
        {
            if (!Handlers.ContainsKey(commandName)) return;

            for (int i = 0; i < Handlers[commandName].Count; i++)
            {
                if(Handlers[commandName][i].IsNotNeeded)
                    Handlers[commandName].RemoveAt(i);
            }

        }

        /// <summary>
        /// Matches on both the method and the target object, so the same method registered for
        /// another object is not affected.
        /// </summary>
        private static CommandHandlerInfo FindByAttr(List<CommandHandlerInfo> list, MethodInfo methodInfo, object routine)
        {
            foreach (CommandHandlerInfo commandHandlerInfo in list)
            {
                if (commandHandlerInfo.MethodInfo.Equals(methodInfo) && commandHandlerInfo.MethodObject.Equals(routine))
                {
                    return commandHandlerInfo;
                }
            }
            return null;
        }
    }
}
