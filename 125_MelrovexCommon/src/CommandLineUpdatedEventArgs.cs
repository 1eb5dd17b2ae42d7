namespace Melrovex.Common
{
    /// <summary>
    /// A command line handed to the running program (its own at start-up): Content holds the
    /// arguments, the program path first. A handler that acts on an argument sets Handled.
    /// </summary>
    public class CommandLineUpdatedEventArgs : EventArgs<string[]>
    {
        public CommandLineUpdatedEventArgs(string[] commandLine)
            : base(commandLine)
        {
        }

        public bool Handled { get; set; }
    }
}
