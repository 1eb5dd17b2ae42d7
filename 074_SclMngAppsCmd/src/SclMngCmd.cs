using CommandLine;
using NLog;
using SclMng.Helpers;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace SclMng.Apps.Cmd
{
    /// <summary>
    /// Class to run SclMng from the command line
    /// </summary>
    public class SclMngCmd
    {
        /// <summary>
        /// execute list
        /// </summary>
        /// <param name="cmdOptions">SclMng Cmd args</param>
        /// <param name="listResources">resources description</param>
        /// <returns><see langword="true"/> if ok, else <see langword="false"/></returns>
        public static bool ExecuteList(SclMngCmdOutputOptions cmdOptions, String listResources)
        {
            bool ret = true;
            // Without -p, plugins are loaded from the current directory, whereas the "plugin" verb
            // looks in a "Plugins" subfolder.
            SclMng sclMng = SclMng.Instance(((cmdOptions.PluginsDirectoryInfo != null) ? cmdOptions.PluginsDirectoryInfo.FullName : Directory.GetCurrentDirectory()));
            // The list is produced only when a resource description is given; the method returns
            // true whether or not anything was listed.
            if ((sclMng != null) && (listResources != null))
            {
                SclMngList.List(listResources, cmdOptions.Repository, sclMng);
            }
            return ret;
        }

        /// <summary>
        /// execute transformation
        /// </summary>
        /// <param name="cmdOptions">SclMng Cmd args</param>
        /// <param name="outputFileName">description scl file generate</param>
        /// <param name="sclMngOptions">option used</param>
        /// <returns><see langword="true"/> if ok, else <see langword="false"/></returns>
        public static bool ExecuteTr(SclMngCmdOutputOptions cmdOptions, out String outputFileName, SclMngOptions sclMngOptions = null)
        {
            // Starts true so that missing options or a missing input file return true without
            // doing anything; only a transformation step that fails turns it false.
            bool ret = true;
            outputFileName = null;
            if ((cmdOptions != null) && (cmdOptions.OutputDirectoryInfo != null))
            {
                // Callers may pass null to get default options.
                SclMngOptions opt = (sclMngOptions == null)?new SclMngOptions():sclMngOptions;
                SclMng sclMng = SclMng.Instance(((cmdOptions.PluginsDirectoryInfo != null) ? cmdOptions.PluginsDirectoryInfo.FullName : Directory.GetCurrentDirectory()));
                if ((sclMng != null) && (cmdOptions.InputFileInfo != null))
                {
                    // check build
                    FileInfo outputInfo = new FileInfo(cmdOptions.OutputDirectoryInfo.FullName + Path.DirectorySeparatorChar + cmdOptions.InputFileInfo.Name);
                    // The up-to-date skip applies only when the output name is the input name, so
                    // it is bypassed when a postfix may be added, when -f is given, or when the
                    // output is not strictly newer than the input.
                    if ((!opt.AddPostfixToSingleIEDSclFilename) && outputInfo.Exists && (outputInfo.LastWriteTime > cmdOptions.InputFileInfo.LastWriteTime) && (!cmdOptions.ForceOutput))
                    {
                        outputFileName = outputInfo.FullName;
                        logger.Info("No Transformation needed: " + outputInfo.FullName + " already exists.");
                    }
                    else
                    {
                        // transformation
                        SclTransformationEngine sclTrasformationEngine = SclTransformationEngine.Create(sclMng, cmdOptions.InputFileInfo.FullName);
                        if (sclTrasformationEngine != null)
                        {
                            SclTransformation sclTransformation = null;
                            if (cmdOptions.Transformations != null)
                            {
                                // Transformations are added in the order given on the command
                                // line, and the first unknown name or failed add stops the loop so
                                // nothing is executed.
                                foreach (String trname in cmdOptions.Transformations)
                                {
                                    sclTransformation = sclMng.CreateTransformation(trname);
                                    if (sclTransformation == null)
                                    {
                                        ret = false;
                                        logger.Error("Invalid transformation", trname);
                                        break;
                                    }
                                    ret = sclTrasformationEngine.AddTransformationUpdate(sclTransformation);
                                    if (!ret)
                                    {
                                        logger.Error("Unable to process transformation", trname);
                                        break;
                                    }
                                }
                            }
                            // Execute runs only if every requested transformation was added; with
                            // a null list it runs with none added.
                            if (ret)
                            {
                                // On success outputFileName may still be null, so the log message
                                // below falls back to a text without a file name.
                                ret = sclTrasformationEngine.Execute(cmdOptions.OutputDirectoryInfo.FullName, out outputFileName, opt);
                                if (ret)
                                {
                                    if (outputFileName != null)
                                    {
                                        logger.Info("Transformation finished successfully: " + outputFileName + " built.");
                                    }
                                    else
                                    {
                                        logger.Info("Transformation finished successfully.");
                                    }
                                }
                            }
                        }
                        else
                        {
                            ret = false;
                        }
                    }
                    // A single error line names the input for every failure path: an unknown
                    // transformation, a rejected add, a failed execute, or an engine that cannot
                    // be created.
                    if (!ret) logger.Error("Fail to apply Transformation on " + cmdOptions.InputFileInfo.FullName);
                }
            }
            return ret;
        }

        /// <summary>
        /// One logger is shared by all static methods; NLog names it after this class.
        /// </summary>
        private static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();


        /// <summary>
        /// Go treatement of the SclMng commands
        /// </summary>
        /// <param name="args">application args</param>
        /// <returns>generated status</returns>
        public static int Go(string[] args)
        {
            // A help or version request maps to SUCCESS; any other parse error maps to FAILURE.
            return CommandLine.Parser.Default.ParseArguments<TrOptions, ListPluginOptions, ListSclOptions>(args)
              .MapResult(
                (TrOptions opts) => RunTrCommand(opts),
                (ListPluginOptions opts) => RunListPluginCommand(opts),
                (ListSclOptions opts) => RunListSclCommand(opts),
                (errs) => errs.All(e => e.Tag == ErrorType.HelpRequestedError || e.Tag == ErrorType.HelpVerbRequestedError || e.Tag == ErrorType.VersionRequestedError) ? SUCCESS : FAILURE);
        }

        private static int RunListPluginCommand(ListPluginOptions opt)
        {
            int ret = FAILURE;
            // Without -p, this uses "<current directory>/Plugins", unlike ExecuteList and
            // ExecuteTr, which use the current directory itself.
            SclMng sclMng = SclMng.Instance(((opt.PluginsPath != null) ? opt.PluginsPath : (Directory.GetCurrentDirectory()+"/Plugins")));

            if (sclMng != null)
            {
                // Two passes list the plugins of kind "sch" and then of kind "tr".
                SclMngList.ListPlugins("sch", sclMng);
                SclMngList.ListPlugins("tr", sclMng);
                ret = SUCCESS;
            }
            return ret;
        }

        private static int RunListSclCommand(ListSclOptions Options)
        {
            // The "scl" verb parses its pattern but does no work here, and always reports success.
            return SUCCESS;
        }

        /// <summary>
        /// Run transformation command "tr"
        /// </summary>
        /// <param name="options">"tr" options</param>
        /// <returns>status result <see cref="FAILURE"/> or <see cref="SUCCESS"/></returns>
        private static int RunTrCommand(TrOptions options)
        {
            bool isOK = false;
            String plugingFolder = options.PluginsPath;
            SclMngCmdOutputOptions cmdOptions = SclMngCmdOptions.Analyze(SclMngCmdInputOptions.Build(options.TransformationList, options.OutputPath, options.ForceOutput, options.Input, options.Reference, plugingFolder));
            if (cmdOptions != null)
            {
                SclMngOptions opt = new SclMngOptions();
                String outputFileName = null;
                // OutputDirectoryInfo is read without a null check here, so Analyze is expected to
                // return options with an output directory whenever it returns non-null.
                opt.SetNoSclGenerationPath(cmdOptions.OutputDirectoryInfo.FullName);
                // Turned off so that an unchanged result does not rewrite the output file.
                opt.WriteSclFileIfNoChange = false;
                // --OutputFilenameUpdate also disables the up-to-date skip in ExecuteTr, because
                // the output name may then differ from the input name.
                opt.AddPostfixToSingleIEDSclFilename = options.OutputFilenameUpdate;
                isOK = ExecuteTr(cmdOptions, out outputFileName, opt);
            }
            if (!isOK)
            {
                return FAILURE;
            }

            return SUCCESS;
        }

        private const int FAILURE = 1;
        private const int SUCCESS = 0;

        /// <summary>
        /// SclMng main function
        /// </summary>
        /// <param name="args">SclMng Cmd args</param>
        public static void Main(string[] args)
        {
            // look first for the NLog config file beside the executable
            List <String> pathConfigFiles = NLog.LogManager.LogFactory.GetCandidateConfigFilePaths().ToList();
            // Inserting at index 0 makes "<executable>.nlog" win over every default candidate
            // path, because NLog loads the first candidate file it finds.
            pathConfigFiles.Insert(0, Process.GetCurrentProcess().MainModule.FileName + ".nlog");
            NLog.LogManager.LogFactory.SetCandidateConfigFilePaths(pathConfigFiles);

            int ret = Go(args);
            if(ret!= SUCCESS)
            {
                logger.Error("Finished with error");
            }
            else
            {
                logger.Info("OK");
            }
            // Environment.Exit ends the process with 0 for success and 1 for failure, which is
            // what scripts calling the tool test.
            Environment.Exit(ret);
        }
    }

    /// <summary>
    /// Base options for command
    /// </summary>
    public abstract class ProgramOptions
    {
        /// <summary>
        /// folder reference used for filtering the process log in stdout
        /// </summary>
        [Option('r', Required = false, HelpText = "Reference folder")]
        public string Reference { get; set; } // repository

        /// <summary>
        /// folder to find plugins libraries
        /// </summary>
        [Option('p', Required = false, HelpText = "Plugins folder. by default use of the plugins folder provide with the tool")]
        public string PluginsPath { get; set; }

    }


    /// <summary>
    /// Transformation options
    /// </summary>
    [Verb("tr")]
    public class TrOptions : ProgramOptions
    {
        /// <summary>
        /// Option: path of the generated file
        /// </summary>
        [Option('o', Required = false, HelpText = "Output path of the generated file")]
        public string OutputPath { get; set; }

        /// <summary>
        /// option for post pend label or name to a single IED scl file
        /// </summary>
        [Option(Required = false, HelpText = "generated filename can be updated")]
        public bool OutputFilenameUpdate { get; set; }

        /// <summary>
        /// Transformation names: comma separated
        /// transformationName1,transformationName2,...
        /// </summary>
        [Option('T', Required = false, HelpText = "List of transformations: transformationName1,transformationName2,...")]
        public string TransformationList { get; set; }

        /// <summary>
        /// Force to generate/update the output
        /// </summary>
        [Option('f', Required = false, HelpText = "Force the build of output")]
        public bool ForceOutput { get; set; }

        /// <summary>
        /// Input parameters
        /// <para>pathname of the scl file</para>
        /// </summary>
        [Value(0, MetaName = "input",
        Required = true,
        HelpText = "Scl file to be transformed")]
        public string Input { get; set; }

    }


    /// <summary>
    /// List plugin options
    /// </summary>
    [Verb("plugin")]
    public class ListPluginOptions : ProgramOptions
    {

    }

    /// <summary>
    /// List Scl options
    /// not use yet
    /// </summary>
    [Verb("scl")]
    public class ListSclOptions : ProgramOptions
    {
        [Value(0,MetaName ="input",
            Required = true,
            HelpText = "pattern matching of Scl file to be listed")]
        public string pattern { get; set; }
    }
}
