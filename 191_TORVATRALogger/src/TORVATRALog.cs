using log4net;
using log4net.Appender;
using Hierarchy = log4net.Repository.Hierarchy;

namespace TORVATRA.Logger
{
    /// <summary>
    /// The log of the data-model manager (driver, service and wizard), written through log4net.
    /// </summary>
    public static class TORVATRALog
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(TORVATRALog));

        public static void Debug(object message)
        {
            log.Debug(message);
        }

        public static void Info(object message)
        {
            log.Info(message);
        }

        public static void Error(object message)
        {
            log.Error(message);
        }

        /// <summary>
        /// Hands every following message to the appender (as the wizard's progress page does).
        /// </summary>
        public static void AddAppender(IAppender appender)
        {
            Hierarchy.Logger logger = (Hierarchy.Logger)log.Logger;
            logger.AddAppender(appender);
            logger.Repository.Configured = true;
        }
    }
}
