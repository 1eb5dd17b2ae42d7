namespace JaldeMex.SutBrick
{
    /// <summary>
    /// Where the library's messages go; the host program sets the delegates.
    /// </summary>
    public static class Logger
    {
        public delegate void LogMethod(string message);

        public static LogMethod FatalLogger;
        public static LogMethod ErrorLogger;
        public static LogMethod WarnLogger;
        public static LogMethod InfoLogger;

        internal static void Error(string message)
        {
            ErrorLogger?.Invoke(message);
        }

        internal static void Info(string message)
        {
            InfoLogger?.Invoke(message);
        }
    }
}
