/*
 * Runs the 7z.exe command-line tool in a hidden window to extract or build archives, then waits
 * for it to finish and returns its exit code. Double quotes are removed from every path first, so
 * each value stays inside the quotes the argument string puts around it.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;    //for process
using System.Linq;
using System.Windows.Forms;

using TORVATRA.Driver;
using TORVATRA.Driver.ServiceClasses;


namespace TORVATRA.Driver.Common
{
    class SevenZipHelper
    {
        public static int ExtractFiles(string archivePath, string destPath, List<string> fileToExtract)
        {
            // x keeps folder paths, -o sets the output folder and -aoa overwrites existing files.
            // For example, ["a.xml","b.xml"] becomes "a.xml" "b.xml", and an empty list leaves one
            // empty quoted name.
            string args = String.Format("x \"{0}\" -o\"{1}\" \"{2}\" -aoa", StripQuotes(archivePath), StripQuotes(destPath), String.Join("\" \"", fileToExtract.Select(f => StripQuotes(f))));
            ProcessStartInfo start = new ProcessStartInfo
            {
                FileName = "7z.exe",
                Arguments = args,
                WindowStyle = ProcessWindowStyle.Hidden
            };
            Process process = Process.Start(start);
            process.WaitForExit();
            return process.ExitCode;
        }

        public static int Extract(string archivePath, string destPath)
        {
            string args = String.Format(@"x ""{0}"" -o""{1}""", StripQuotes(archivePath), StripQuotes(destPath));
                ProcessStartInfo start = new ProcessStartInfo
                {
                    FileName = "7z.exe",
                    Arguments = args,
                    WindowStyle = ProcessWindowStyle.Hidden
                };
                Process process = Process.Start(start);
                process.WaitForExit();
            return process.ExitCode;
        }


        public static int CompressFiles(string archivePath, List<string> fileToExtract)
        {
            // a adds to the archive, -r recurses into folders, -mx9 sets the highest compression
            // level and -mmt4 uses four threads.
            string args = String.Format(@"a ""{0}"" ""{1}"" -r -mx9 -mmt4", StripQuotes(archivePath), String.Join("\" \"", fileToExtract.Select(f => StripQuotes(f))));
            ProcessStartInfo start = new ProcessStartInfo
            {
                FileName = "7z.exe",
                Arguments = args,
                WindowStyle = ProcessWindowStyle.Hidden
            };
            Process process = Process.Start(start);
            process.WaitForExit();
            return process.ExitCode;
        }

        private static string StripQuotes(string value)
        {
            // A null value stays null, which String.Format writes as an empty string.
            return value == null ? null : value.Replace("\"", string.Empty);
        }
    }
}
