/*
 * Turns the command line into one action, runs it and maps the outcome to an exit code. Main
 * prints the assembly's title block, builds a CommandLineHelper from the arguments, and hands it
 * to GetAction, which picks the matching IProgramAction. The action's Run result or exception then
 * decides whether Main returns 0, -2 or -3.
 */
using System;
using System.Reflection;
using LANRATEC.Tools.PreferencesUpdater.Actions;
using LANRATEC.Tools.PreferencesUpdater.Helpers;


namespace LANRATEC.Tools.PreferencesUpdater
{
    public sealed class Program
    {
        /// <summary>
        /// A private constructor stops instances from being made, since every member is static.
        /// </summary>
        private Program() { }

        private static void PrintAppTitle()
        {
            string myLocation = Assembly.GetExecutingAssembly().Location;
            Console.WriteLine(AssembyInfoHelper.GetAssemblyTitle(myLocation));
            Console.WriteLine("Version: " + AssembyInfoHelper.GetAssemblyVersion(myLocation));
            Console.WriteLine("Build: " + AssembyInfoHelper.GetAssemblyFileVersion(myLocation));
            Console.WriteLine(AssembyInfoHelper.GetCopyright(myLocation));
            Console.WriteLine("All rights reserved.");
            Console.WriteLine();
        }

        /// <summary>
        /// Returns null for a null helper or for any WorkAction it does not handle, including None;
        /// Main treats null as an abort.
        /// </summary>
        private static IProgramAction GetAction (CommandLineHelper cmd)
        {

            if (cmd == null)
            {
                return null;
            }

            switch (cmd.WorkAction)
            {
                case WorkAction.ShowHelp:
                    return new HelpAction(cmd);

                case WorkAction.Backup:
                    return new BackupAction(cmd);

                case WorkAction.Restore:
                    return new RestoreAction(cmd);

                case WorkAction.Delete:
                    return new DeleteAction(cmd);

                default:
                    return null;
            }
        }

        /// <summary>
        /// Main entry point.
        /// </summary>
        /// <param name="args">Command line arguments.</param>
        /// <returns>0: No errors were encountered. 
        /// <para>-1: Program aborted.</para>
        /// <para>-2: An exception was thrown while running the action.</para>
        /// <para>-3: The action specified failed gracefully.</para></returns>
        public static int Main(string[] args)
        {
            PrintAppTitle();

            // Check command line and get action
            CommandLineHelper cmd = CommandLineHelper.GetInstance(args);
            IProgramAction action = GetAction(cmd);
            // With no runnable action, nothing else runs: the abort is logged and -1 is returned.
            if (action == null)
            {
                ProgramLog.Log("Program aborted.");
                return -1;
            }

            // Do work
            bool ret = false;
            // Any exception thrown by Run is caught, logged with ProgramLog.Error and mapped to
            // -2, so it never escapes Main.
            try
            {
                ret = action.Run();
            }
            catch (Exception ex)
            {
                ProgramLog.Error(ex.Message);
                return -2;
            }

            // We are done!
            if (!ret)
            {
                // Run returned false, meaning the action failed without throwing.
                return -3;
            }
            return 0;
        }
    }
}
