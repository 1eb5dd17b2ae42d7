using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    /// <summary>
    /// Helper class with singleton and static method support to get work mode and work directory
    /// </summary>
    public sealed class CommandLineHelper
    {
        #region Variables

        public WorkAction WorkAction { get; private set; }

        public WorkMode WorkModeFrom { get; private set; }

        public WorkMode WorkModeTo { get; private set; }

        public string AssemblyVersionFrom { get; private set; }

        public string FileVersionFrom { get; private set; }

        public string PublisherFrom { get; private set; }

        public string AssemblyVersionTo { get; private set; }

        public string FileVersionTo { get; private set; }

        public string PublisherTo { get; private set; }

        public string Username { get; private set; }

        public string WorkDir { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Until Parse runs, the action and both modes are None.
        /// </summary>
        private CommandLineHelper()
        {
            WorkAction = WorkAction.None;
            WorkModeFrom = WorkMode.None;
            WorkModeTo = WorkMode.None;
        }

        #endregion

        #region Singleton methods

        private static object Lock = new object();
        private static CommandLineHelper mInstance;

        /// <summary>
        /// Singleton access method to recieve the class instance
        /// </summary>
        /// <param name="args">The command line parameters as array of strings</param>
        /// <returns>The class instance with parsed parameters</returns>
        internal static CommandLineHelper GetInstance(string [] args)
        {
            // Double-checked lock so that only one instance is created if called from several
            // threads.
            if (mInstance == null)
            {
                lock (Lock)
                {
                    if (mInstance == null)
                    {
                        mInstance = new CommandLineHelper();
                    }
                }
            }

            // Parse runs on every call, so a later call overwrites the values parsed earlier in
            // the shared instance.
            mInstance.Parse(args);

            return mInstance;
        }

        #endregion

        #region Implements

        private void Parse(string [] args)
        {
            const String logPathPattern = @"^\-LogPath\=(.+)$";

            // identify log path
            string logPath = IdentifyParameter(logPathPattern, args);
            // The log path is handled before validation, so validation errors already go to the
            // requested log.
            if (!string.IsNullOrEmpty(logPath)) { ProgramLog.Init(logPath); }
            
            // validate - ie. to ensure all required parameters are present
            if (!ValidateParamters(args))
            {
                ProgramLog.Error("Required command line parameter is missing, aborting...");
                // A validation failure leaves every other property unset and only switches to
                // showing help.
                WorkAction = WorkAction.ShowHelp;
                return;
            }

            // identify action
            WorkAction = IdenfiyAction(args);

            // identify rest of common parameters
            WorkDir = IdentifyParameter(@"^\-WorkDir\=(.+)$", args);
            AssemblyVersionFrom = IdentifyParameter(@"^\-AssemblyVersion\=(.+)$", args);
            FileVersionFrom = IdentifyParameter(@"^\-FileVersion\=(.+)$", args);
            PublisherFrom = IdentifyParameter(@"^\-Publisher\=(.+)$", args);
            WorkModeFrom = IdenfiyMode(AssemblyVersionFrom);

            // if this is restore operation, parse parameters related to restore
            if (WorkAction == WorkAction.Restore)
            {
                // The target version values are read only for restore; for backup and delete they
                // stay null and WorkModeTo stays None.
                AssemblyVersionTo = IdentifyParameter(@"^\-AssemblyVersionTo\=(.+)$", args);
                FileVersionTo = IdentifyParameter(@"^\-FileVersionTo\=(.+)$", args);
                PublisherTo = IdentifyParameter(@"^\-PublisherTo\=(.+)$", args);
                WorkModeTo = IdenfiyMode(AssemblyVersionTo);
            }

            // Username is optional; when absent it is null.
            Username = IdentifyParameter(@"^\-Username\=(.+)$", args);
        }

        /// <summary>
        /// This method verifies if the command line parameters passed in from pack/unpack program,
        /// contains all the required parameters. It does not validate the values from the passed
        /// parameters though, whether the values are valid in job domain or not.
        /// </summary>
        /// <param name="args">The command line parameters as array of strings</param>
        /// <returns>True if all of them are present, false otherwise</returns>
        internal static bool ValidateParamters(string[] args)
        {
            // check action type
            WorkAction action = IdenfiyAction(args);
            if (action == WorkAction.None) { ProgramLog.Error("Unable to identify action."); return false; }

            // first search for required parameters and see if any of them cannot be located
            string workDir = IdentifyParameter(@"^\-WorkDir\=(.+)$", args);
            string assemblyVersionFrom = IdentifyParameter(@"^\-AssemblyVersion\=(.+)$", args);
            string fileVersionFrom = IdentifyParameter(@"^\-FileVersion\=(.+)$", args);
            string publisherFrom = IdentifyParameter(@"^\-Publisher\=(.+)$", args);

            // check for null - the required parameters that are missing
            if (string.IsNullOrEmpty(workDir)) { ProgramLog.Error("WorkDir parameter is missing."); return false; }
            // Only presence is checked; a value that is not a version still passes and yields
            // WorkMode.None later.
            if (string.IsNullOrEmpty(assemblyVersionFrom)) { ProgramLog.Error("AssemblyVersion parameter is missing."); return false; }
            if (string.IsNullOrEmpty(fileVersionFrom)) { ProgramLog.Error("FileVersion parameter is missing."); return false; }
            if (string.IsNullOrEmpty(publisherFrom)) { ProgramLog.Error("Publisher parameter is missing."); return false; }

            // now, if the action type is restore verify that other parameters standing for the action restore are defined
            if (action == WorkAction.Restore)
            {
                string assemblyVersionTo = IdentifyParameter(@"^\-AssemblyVersionTo\=(.+)$", args);
                string fileVersionTo = IdentifyParameter(@"^\-FileVersionTo\=(.+)$", args);
                string publisherTo = IdentifyParameter(@"^\-PublisherTo\=(.+)$", args);

                // check for null - the required parameters that are missing
                if (string.IsNullOrEmpty(assemblyVersionTo)) { ProgramLog.Error("AssemblyVersionTo parameter is missing."); return false; }
                if (string.IsNullOrEmpty(fileVersionTo)) { ProgramLog.Error("FileVersionTo parameter is missing."); return false; }
                if (string.IsNullOrEmpty(publisherTo)) { ProgramLog.Error("PublisherTo parameter is missing."); return false; }
            }

            return true;
        }

        /// <summary>
        /// This method tests each of the given arguments and, for those matching the pattern, gets the value
        /// of single group; the last matching value is returned.
        /// </summary>
        /// <param name="pattern">The regex (using format of csharp regex library) pattern to match</param>
        /// <param name="args">The arguments that should be tested upon presence matching the pattern</param>
        /// <returns>The value of single group or null if the search is insuccessful or no argument matches the pattern</returns>
        internal static string IdentifyParameter(string pattern, string[] args)
        {
            // check invalid pattern
            if (string.IsNullOrEmpty(pattern) || args == null) { return null; }

            int occurrenceCount = 0;
            string parameter = null;

            foreach (string input in args)
            {
                string arg = IdentifyParameterSingle(pattern, input);
                // An empty match value is not counted, so it is treated as absent.
                if (!string.IsNullOrEmpty(arg))
                {
                    parameter = arg;
                    occurrenceCount++;
                }
            }

            // not found
            if (occurrenceCount == 0) { return null; }

            // warn multiple occurrence
            if (occurrenceCount > 1)
            {
                // When a parameter repeats, the last one wins; for example -Username=a then
                // -Username=b gives b.
                ProgramLog.Warn(String.Format("Command line parameter occurred more than once. Last value is used. Pattern: '{0}', value: '{1}'.", pattern, parameter));
            }

            // return value
            return parameter;
        }

        /// <summary>
        /// This method tests the given input and if it matches the pattern, gets the value of single group
        /// and returns it as a single value
        /// </summary>
        /// <param name="pattern">The regex (using format of csharp regex library) pattern to match</param>
        /// <param name="input">The input that should be tested upon presence matching the pattern</param>
        /// <returns>The value of single group or null if the search is insuccessful or input doesn't match the pattern</returns>
        internal static string IdentifyParameterSingle(string pattern, string input)
        {
            // check invalid pattern
            if (string.IsNullOrEmpty(pattern) || string.IsNullOrEmpty(input)) { return null; }

            // build the regex
            Regex regex = new Regex(pattern, RegexOptions.IgnoreCase);

            // get the match
            Match match = regex.Match(input);

            // if the groups count is 2 (including full match group)
            if (match.Groups.Count == 2) { return match.Groups[1].Value; }

            // otherwise further actions
            return null;
        }
        #endregion

        #region Identification of Action

        private static WorkAction IdenfiyAction(string[] args)
        {
            string tag = IdentifyParameter(@"^\-Action\=(.+)$", args);
            if (!string.IsNullOrEmpty(tag))
            {
                // ToUpper uses the current culture when comparing the action names.
                switch (tag.ToUpper())
                {
                    case "BACKUP": return WorkAction.Backup;
                    case "RESTORE": return WorkAction.Restore;
                    case "DELETE": return WorkAction.Delete;
                }
            }

            return WorkAction.None;
        }

        #endregion

        #region Identification of work mode

        private static WorkMode IdenfiyMode(string assemblyVersion)
        {
            try
            {
                // A null or malformed version throws here and gives WorkMode.None.
                Version version = new Version(assemblyVersion);

                // ToString keeps the fields as given, so 3.4 gives "3.4", matches no case, and
                // falls through to Normal.
                switch (version.ToString())
                {
                    // pre rebranding
                    case "3.0.0.0":
                    case "3.1.0.0":
                    case "3.1.1.0":
                    case "3.2.0.0":
                    case "3.2.1.0":
                    case "3.3.0.0":
                        return WorkMode.PreRebr;

                    // post rebranding
                    case "3.4.0.0":
                    case "3.4.1.0":
                        return WorkMode.Debranded;

                    // pre V400
                    case "3.5.0.0":
                    case "3.5.1.0":
                    case "3.5.2.0":
                    case "3.6.0.0":
                        return WorkMode.PreV400;

                    // pre V500
                    case "4.0.0.0":
                    case "4.0.1.0":
                        return WorkMode.PreV500;
                }
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to identify operating mode for assembly version '{0}', exception: '{1}'.", assemblyVersion, ex.Message));
                return WorkMode.None;
            }

            // otherwise 
            return WorkMode.Normal;
        }
        #endregion
    }
}
