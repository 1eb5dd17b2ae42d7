using log4net;

namespace JaldeMex.SesuBrick.Logger
{
    /// <summary>
    /// Error log of the update library.
    /// </summary>
    public static class ErrorLogger
    {
        private static readonly ILog log = LogManager.GetLogger("JaldeMex.SesuBrick");

        public static void Invoke(string message)
        {
            log.Error(message);
        }
    }
}
