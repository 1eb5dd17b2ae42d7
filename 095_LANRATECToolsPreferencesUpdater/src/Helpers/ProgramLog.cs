using System;
using System.IO;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    internal static class ProgramLog
    {
        // The path to the log file (if any)
        private static string path;
        // The stream for the log file
        private static StreamWriter log;

        /// <summary>
        /// Initializes the log given a full log file path
        /// </summary>
        /// <param name="logPath">The full path to the log file</param>
        /// <returns>True if successful</returns>
        internal static bool Init(string logPath)
        {
            try
            {
                path = logPath;

                // Create the path, if it already does not exist
                string directory = Path.GetDirectoryName(path);
                if (!string.IsNullOrEmpty(directory) && !Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }

                // Opening in append mode and closing at once checks that the file can be written,
                // without truncating an existing log.
                log = new StreamWriter(path, true);
                log.Close();

            }
            catch(Exception ex)
            {
                Console.WriteLine(ex.Message);
                // Clearing the path turns later Log calls into console-only output.
                path = null;
                return false;
            }
            finally
            {
                // Runs on both paths, so no writer is kept between calls; each Log call opens and
                // closes the file itself.
                log = null;
            }
 
            return true;
        }

        internal static bool IsInitialized()
        {
            // Set only by a successful Init; before that, messages go to the console only.
            return !string.IsNullOrEmpty(path);
        }

        internal static void Log(string text)
        {
            Console.WriteLine(text);

            if (string.IsNullOrEmpty(path)) 
            {
                return;   // Nothing to do.
            }

            try
            {
                // The file is reopened for every message, so each line is flushed to disk even if
                // the process ends abruptly.
                log = new StreamWriter(path, true);
                log.WriteLine(string.Format("{0}\t {1}", DateTime.Now, text));
                log.Close();

            }
            catch 
            { 
			}
            finally
            {
                log = null;
            }
        }

        internal static void Warn(string text)
        {
            Log(string.Format("Warning: {0}", text));
        }

        internal static void Error(string text)
        {
            Log(string.Format("Error: {0}", text));
        }
    }
}
