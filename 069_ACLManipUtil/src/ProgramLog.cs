using System;
using System.IO;

namespace ACLManipUtil
{
    /// <summary>
    /// Simple multi-threaded program log.
    /// </summary>
    internal static class ProgramLog
    {
        /// <summary>
        /// One lock serializes console output and file appends, so lines from concurrent callers do
        /// not interleave.
        /// </summary>
        private static object Lock = new object();
        private static string path;
        private static StreamWriter log;

        /// <summary>
        /// Initializes log.
        /// Any further text written to log will be append to whatever text is already in it.
        /// If log doesn't exist, log is created.
        /// If log can't be initialized, text is written to Console only.
        /// </summary>
        /// <param name="logPath">Log file path.</param>
        internal static bool Init(string logPath)
        {
            try
            {
                // The path is stored before the checks so the catch block can reset it to null,
                // which switches logging to console only.
                path = logPath;
                string directory_name = Path.GetDirectoryName(path);

                // An empty directory name means a bare file name relative to the current
                // directory, so there is nothing to create.
                if (!string.IsNullOrEmpty(directory_name))
                {
                    // path is not a file in current directory (DirectoryName is returned as empty string), make sure directory exists
                    if (!Directory.Exists(directory_name))
                    {
                        Directory.CreateDirectory(directory_name);
                    }
                }

                // create log file (throws exceptions if fails)
                log = new StreamWriter(path, true);
                // The writer is opened only to prove the file can be created or appended, then
                // closed at once; each later write reopens it.
                log.Close();
            }
            catch (Exception ex)
            {
                // log initialization failed, write to console and set path to null
                Console.Out.WriteLine(string.Format("Warning: Unable to initialize program log. Log path: {0}. Exception: {1}", logPath, ex.Message));
                // With path null, Log still writes to the console and skips the file.
                path = null;
                return false;
            }
            finally
            {
                log = null;
            }

            return true;
        }

        /// <summary>
        /// Thread-safe log for fininte text.
        /// </summary>
        /// <param name="text">Text to log.</param>
        internal static void Log(string text)
        {
            // The console line is written before the path check so output is never lost even when
            // file logging is disabled.
            lock (Lock)
            {
                Console.Out.WriteLine(text);

                if (string.IsNullOrEmpty(path))
                {
                    // if path is not set, only write to console and return
                    return;
                }

                try
                {
                    // Opening in append mode per call keeps no handle between writes, so a failed
                    // write does not affect later ones.
                    log = new StreamWriter(path, true);
                    log.WriteLine("{0}    {1}", DateTime.Now.ToString(), text);
                    log.Close();
                }
                catch
                {
                    // failure to write to log file is ignored
                }
                finally
                {
                    log = null;
                }
            }
        }

        /// <summary>
        /// Thread-safe log for error text.
        /// </summary>
        /// <param name="text">Text to log.</param>
        internal static void Error(string text)
        {
            Log(string.Format("Error: {0}", text));
        }

        /// <summary>
        /// Thread-safe log for warning text.
        /// </summary>
        /// <param name="text">Text to log.</param>
        internal static void Warning(string text)
        {
            Log(string.Format("Warning: {0}", text));
        }
    }
}
