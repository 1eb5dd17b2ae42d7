using System;

using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    /// <summary>
    /// Prints usage text; it needs no configuration, so it also works when the parameters are
    /// invalid.
    /// </summary>
    class HelpAction : AbstractAction
    {
        /// <summary>
        /// Constructor for class
        /// </summary>
        /// <param name="cmd">The parsed command line parameters</param>
        public HelpAction(CommandLineHelper cmd)
            : base(cmd)
        {
        }

        /// <summary>
        /// Run method - displays usage on the console
        /// </summary>
        protected override bool OnRunAction()
        {
            Console.Out.WriteLine("Usage:");
            // This text lists switches that Parse does not read; Parse reads -Action= and related
            // -Name=value arguments.
            Console.Out.WriteLine(@"-backupPreferences -normalMode|-preRebrandingMode [Path to FennoZa S1 Studio executable] [Path to work dir]");
            Console.Out.WriteLine(@"-restorePreferences -normalMode|-preRebrandingMode [Path to FennoZa S1 Studio executable] [Path to work dir]");
            Console.Out.WriteLine(@"-removePreferences -normalMode|=preRebrandingMode [Path to FennoZa S1 Studio executable] [Path to work dir]");

            return true;
        }
    }
}
