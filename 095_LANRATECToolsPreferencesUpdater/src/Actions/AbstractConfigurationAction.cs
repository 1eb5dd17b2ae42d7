using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    /// <summary>
    /// Base for actions that need the loaded configuration and the command line applied to it.
    /// </summary>
    abstract class AbstractConfigurationAction : AbstractAction
    {
        #region Works

        public AbstractConfigurationAction(CommandLineHelper conf)
            : base(conf)
        {
            Config = Configuration.Instance;
            // A failure here only logs and returns; the object is still built, so Run goes ahead
            // with whatever state Config has.
            if (!Config.Loaded)
            {
                ProgramLog.Error("Unable to load configuration file.");
                return;
            }
            // Applies version, publisher, user and work dir from the command line to the shared
            // configuration; it runs only after a successful load.
            if (!Config.ProcessCommandLineParams(CommandLine))
            {
                ProgramLog.Error("Unable to process command line params.");
                return;
            }
        }
        #endregion

        #region Variables

        protected Configuration Config { get; private set; }

        #endregion
    }
}
