/*
 * Holds the raw command-line strings and the force flag exactly as given, with no checking or
 * defaults. The private constructor makes Build the only way to create one, and
 * SclMngCmdOptions.Analyze turns it into a resolved SclMngCmdOutputOptions.
 */
using NLog;

namespace SclMng.Helpers
{
    public class SclMngCmdInputOptions
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();

        private string Transformation_;
        /// <summary>
        /// Still the unsplit comma-separated text; Analyze splits it into names.
        /// </summary>
        public string transformationCommaList
        {
            get
            {
                return Transformation_;
            }
        }
        private string OutputPath_;
        public string OutputPath
        {
            get
            {
                return OutputPath_;
            }
        }
        private bool ForceOutput_;
        public bool ForceOutput
        {
            get
            {
                return ForceOutput_;
            }
        }
        private string Input_;
        /// <summary>
        /// May be a file path, a path relative to the repository, or a name looked up in the
        /// repository; GetInputFileName tries them in that order.
        /// </summary>
        public string Input
        {
            get
            {
                return Input_;
            }
        }

        private string Repository_;
        public string Repository
        {
            get
            {
                return Repository_;
            }
        }
        private string PluginPath_;
        public string PluginPath
        {
            get
            {
                return PluginPath_;
            }
        }
        private SclMngCmdInputOptions(string transformation, string outputPath, bool forceOutput, string input, string repository, string pluginPath)
        {
            Transformation_ = transformation;
            OutputPath_ = outputPath;
            ForceOutput_ = forceOutput;
            Input_ = input;
            Repository_ = repository;
            PluginPath_ = pluginPath;
        }
        /// <summary>
        /// Arguments are stored unchanged, nulls included; Analyze later replaces nulls with
        /// defaults where it has one.
        /// </summary>
        public static SclMngCmdInputOptions Build(string transformation, string outputPath, bool forceOuptput, string input, string repository, string pluginPath)
        {
            return new SclMngCmdInputOptions(transformation, outputPath, forceOuptput, input, repository, pluginPath);
        }
    }
}
