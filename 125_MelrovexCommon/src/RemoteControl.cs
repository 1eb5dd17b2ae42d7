using System;

namespace Melrovex.Common
{
    /// <summary>
    /// Hands a command line to the modules of the running program: the main window signals its
    /// own command line once it is ready, and every subscriber gets it in turn until one has
    /// handled it.
    /// </summary>
    public static class RemoteControl
    {
        public static event EventHandler<CommandLineUpdatedEventArgs> CommandLineUpdated;

        public static void SignalExternalCommandLineArgs(string[] commandLine)
        {
            CommandLineUpdatedEventArgs e = new CommandLineUpdatedEventArgs(commandLine ?? new string[0]);
            EventHandler<CommandLineUpdatedEventArgs> handlers = CommandLineUpdated;
            if (handlers != null)
            {
                foreach (EventHandler<CommandLineUpdatedEventArgs> handler in handlers.GetInvocationList())
                {
                    if (e.Handled)
                        break;
                    handler(null, e);
                }
            }
        }
    }
}
