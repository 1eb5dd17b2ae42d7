/*
 * Writes each message to the console and, once Init has accepted a path, appends it with a
 * timestamp to that file. Init only checks that the file can be opened for appending and stores
 * the path. Log reopens and closes the file for every message, so no handle stays open between
 * calls. A failed Init clears the shared path, so later messages go only to the console.
 */
using System;
using System.IO;

namespace COMPlusRegistrationUtil
{
    static class ProgramLog
    {
        static private string path;
        static private StreamWriter log;
        static private object Lock = new object();

        static internal bool Init(string logPath)
        {
            try
            {
                path = logPath;
                string dir = Path.GetDirectoryName(path);
                if (!String.IsNullOrEmpty(dir) && !Directory.Exists(dir))
                {
                    Directory.CreateDirectory(dir);
                }
                // Opening with append set creates a missing file without truncating an existing
                // one, which proves the path is writable before it is kept.
                log = new StreamWriter(path, true);
                log.Close();
                return true;
            }
            catch (Exception e)
            {
                Console.Out.WriteLine(string.Format("Warning: Unable to initialize program log. Log path: {0}. Exception: {1}", logPath, e.Message));
                path = null;
                return false;
            }
            finally
            {
                log = null;
            }
        }

        static internal void Log(string text)
        {
            // The lock serializes console and file writes, because messages may come from several
            // calling threads.
            lock (Lock)
            {
                Console.Out.WriteLine(text);
                if (String.IsNullOrEmpty(path))
                    return;

                try
                {
                    log = new StreamWriter(path, true);
                    log.WriteLine("{0}    {1}", DateTime.Now.ToString(), text);
                    log.Close();
                    return;
                }
                catch
                {
                    // Write failures are swallowed, so logging never throws into the caller.
                    return;
                }
                finally
                {
                    log = null;
                }
            }
        }

        static internal void Error(string text)
        {
            Log(string.Format("Error: {0}", text));
        }
    }
}
