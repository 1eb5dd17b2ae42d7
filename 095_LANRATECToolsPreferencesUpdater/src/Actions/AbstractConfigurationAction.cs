/*
 * Base for actions that need the program configuration: the constructor takes
 * Configuration.Instance, requires it to be loaded, then passes it the parsed command line, and
 * derived classes read the result through Config in OnRunAction.
 */
using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    abstract class AbstractConfigurationAction : AbstractAction
    {
        #region Works

        public AbstractConfigurationAction(CommandLineHelper conf)
            : base(conf)
        {
            Config = Configuration.Instance;
            // A failure here logs and marks the set-up as failed, so Run returns false without
            // running the action.
            if (!Config.Loaded)
            {
                ProgramLog.Error("Unable to load configuration file.");
                SetupFailed = true;
                return;
            }
            // Runs only after the load check passes, so command line values are applied to a
            // loaded configuration.
            if (!Config.ProcessCommandLineParams(CommandLine))
            {
                ProgramLog.Error("Unable to process command line params.");
                SetupFailed = true;
                return;
            }
        }
        #endregion

        #region Variables

        /// <summary>
        /// Assigned before the checks, so it is set even when set-up fails; Run just never calls
        /// OnRunAction in that case.
        /// </summary>
        protected Configuration Config { get; private set; }

        #endregion
    }
}
