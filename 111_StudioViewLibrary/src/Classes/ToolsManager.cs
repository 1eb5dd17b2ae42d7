/*
 * Starts an external application through Process.Start, optionally opening a file, and reports
 * success as a bool. Any failure to start is logged and returns false instead of being thrown. The
 * two-argument overload passes empty options.
 */
using System;
using System.IO;
using System.Globalization;
using System.Diagnostics;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.View.Library.Classes
{
    public static class ToolsManager
    {
        public static bool StartProcess(string pathApp, string pathFile)
        {               
            return StartProcess(pathApp, pathFile, string.Empty);
        }
        
        public static bool StartProcess(string pathApp, string pathFile, string options)
        {
            // The application is passed unquoted: the process start quotes a path with spaces itself on
            // Windows, and Mono would take added quotes as part of the name.
            string app = pathApp;
            // Options come before the quoted file path; options "-r" and file "a b.txt" give -r "a
            // b.txt". With empty options the arguments start with a space.
            string option = string.Format(CultureInfo.InvariantCulture, "{0} \"{1}\"", options, pathFile);

            ProcessStartInfo processInfo = new ProcessStartInfo(app);
            // Without a file, no arguments are set, so any options are dropped as well.
            if (!string.IsNullOrEmpty(pathFile))
            {
                processInfo.Arguments = option;
            }

            processInfo.ErrorDialog = true;
            try
            {
                // The working directory becomes the application's folder; if the path can't be
                // parsed, the exception is ignored and the default directory stays.
                processInfo.WorkingDirectory = Path.GetDirectoryName(pathApp);
            }
            catch
            {
            }

            try
            {
                Process.Start(processInfo);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);

                return false;
            }            

            return true;
        }
    }
}
