/*
 * Forwards messages at four levels to the IAppLog passed to Initialize, holding it in one static
 * field shared by the whole library.
 */
using Melrovex.Common;

namespace Melrovex.DescriptionReader
{
    public static class Logger
    {
        static IAppLog instance = null;

        /// <summary>
        /// Calls made before this, or after passing null, are silently dropped; a later call
        /// replaces the earlier log.
        /// </summary>
        public static void Initialize(IAppLog log)
        {
            instance = log;
        }

        public static void Error(object message)
        {
            if (instance != null)
            {
                instance.Error(message);
            }
        }
        public static void Info(object message)
        {
            if (instance != null)
            {
                instance.Info(message);
            }
        }
        public static void Debug(object message)
        {
            if (instance != null)
            {
                instance.Debug(message);
            }
        }
        public static void Fatal(object message)
        {
            if (instance != null)
            {
                instance.Fatal(message);
            }
        }
    }
}
