using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    /// <summary>
    /// This is base abstract class to run action for the program
    /// </summary>
    abstract class AbstractAction : IProgramAction
    {
        #region Implementations

        /// <summary>
        /// This is implemented method to run action - the public method
        /// calls OnRunAction
        /// </summary>
        public bool Run()
        {
            // call run action, unless the set-up of the action failed
            return !SetupFailed && OnRunAction();
        }

        #endregion

        #region Implementations
        /// <summary>
        /// Abstract method to run action, the original Run()
        /// method calls OnRunAction to run the action
        /// </summary>
        protected abstract bool OnRunAction();
        #endregion

        #region Works

        /// <summary>
        /// Constructor to base class, stores the command line parameters
        /// </summary>
        /// <param name="conf">The parsed command line parameters</param>
        public AbstractAction(CommandLineHelper conf)
        {
            // The parsed parameters are kept for the derived actions; this base class never reads
            // them itself.
            CommandLine = conf;
        }

        #endregion

        #region Variables for base class

        /// <summary>
        /// Only the constructor sets this, so an action stays bound to the parameters it was
        /// created with.
        /// </summary>
        protected CommandLineHelper CommandLine { get; private set; }

        /// <summary>
        /// Set by a derived constructor whose set-up failed; Run then returns false.
        /// </summary>
        protected bool SetupFailed { get; set; }

        #endregion
    }
}
