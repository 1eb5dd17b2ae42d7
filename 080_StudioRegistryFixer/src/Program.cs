/*
 * Console entry point: given exactly one argument "fix", in any letter case, it runs a
 * detect-then-fix pass on one issue object and reports the outcome only through the process exit
 * code.
 */
namespace Studio.RegistryFixer
{
    using Studio.Diagnostics;
    using System;

    public sealed class Program
    {
        private const string FIX = "fix";

        private Program()
        {
        }

        public static void Main(string[] args)
        {
            if (args.Length == 1)
            {
                if (string.Equals(args[0], FIX, StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        var fixissue = new PSLRegistryFixabeIssue();
                        // Fix runs only after Detect finds the issue; if nothing is found, the
                        // exit code stays 0.
                        if (fixissue.Detect())
                        {
                            if (!fixissue.Fix())
                            {
                                Environment.ExitCode = -1;
                            }
                        }
                    }
                    catch
                    {
                        Environment.ExitCode = -1;
                    }
                    return;
                }
                // -2 means one argument other than "fix"; -3 below means zero or several
                // arguments.
                Environment.ExitCode = -2;
            }
            else
            {
                Environment.ExitCode = -3;
            }
        }
    }
}
