/*
 * Holds the result of option analysis, which is never changed after creation: the resolved
 * repository, output and plugins folders, the input file, the split transformation names and the
 * force flag. Build is the only way to create one; it stores the values unchanged and writes each
 * non-null one to the trace log. OutputPath and Input expose the full path strings of the stored
 * output folder and input file, returning null when those are null. Any folder, the input file and
 * the transformation array may be null, since SclMngCmdOptions returns null for whatever it could
 * not resolve.
 */
using SclMng.Core;
using System;
using System.IO;
using System.Linq;
using NLog;

namespace SclMng.Helpers
{
    public class SclMngCmdOutputOptions
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();

        private DirectoryInfo Repository_;
        public DirectoryInfo Repository
        {
            get
            {
                return Repository_;
            }
        }

        private DirectoryInfo OutputDirectoryInfo_;

        public DirectoryInfo OutputDirectoryInfo
        {
            get
            {
                return OutputDirectoryInfo_;
            }
        }

        /// <summary>
        /// Derived on each read from OutputDirectoryInfo; nothing is cached.
        /// </summary>
        public string OutputPath
        {
            get
            {
                string ret = null;
                if (OutputDirectoryInfo != null)
                {
                    ret = OutputDirectoryInfo.FullName;
                }
                return ret;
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
        private String[] Transformations_;
        /// <summary>
        /// Entries are exactly as split from the comma list, untrimmed and possibly empty.
        /// </summary>
        public String[] Transformations
        {
            get
            {
                return Transformations_;
            }
        }
        private FileInfo InputFileInfo_;
        public FileInfo InputFileInfo
        {
            get
            {
                return InputFileInfo_;
            }
        }

        /// <summary>
        /// Null when no input file was found by any of the lookups.
        /// </summary>
        public string Input
        {
            get
            {
                string ret = null;
                if (InputFileInfo != null)
                {
                    ret = InputFileInfo.FullName;
                }
                return ret;
            }
        }

        private DirectoryInfo PluginsDirectoryInfo_;
        public DirectoryInfo PluginsDirectoryInfo
        {
            get
            {
                return PluginsDirectoryInfo_;
            }
        }

        private SclMngCmdOutputOptions(DirectoryInfo repository, DirectoryInfo pathOutputInfo, bool forceOutput, string[] transformations, FileInfo inputFileInfo, DirectoryInfo pluginsDirectoryInfo)
        {
            Repository_ = repository;
            OutputDirectoryInfo_ = pathOutputInfo;
            ForceOutput_ = forceOutput;
            Transformations_ = transformations;
            InputFileInfo_ = inputFileInfo;
            PluginsDirectoryInfo_ = pluginsDirectoryInfo;
        }

        public static SclMngCmdOutputOptions Build(DirectoryInfo repository, DirectoryInfo pathOutputInfo, bool forceOutput, string[] transformations, FileInfo inputFileInfo, DirectoryInfo pluginsDirectoryInfo)
        {
            SclMngCmdOutputOptions opt = new SclMngCmdOutputOptions(repository, pathOutputInfo, forceOutput, transformations, inputFileInfo, pluginsDirectoryInfo);

            // Null values are skipped in the trace, so a missing line means that item was
            // unresolved; ForceOutput is logged in every case.
            if (inputFileInfo != null)
                logger.Trace("InputFile:" + inputFileInfo.FullName);
            if (transformations != null)
                logger.Trace("TransformationNameList:" + String.Join(",", transformations));
            if (pathOutputInfo != null)
                logger.Trace("OutputFolder:" + pathOutputInfo.FullName);
            logger.Trace("ForceOutput:" + forceOutput.ToString());
            if (repository!=null)
                logger.Trace("repository:" + repository.FullName);
            if (pluginsDirectoryInfo != null)
                logger.Trace("PluginsFolder:" + pluginsDirectoryInfo.FullName);

            return opt;
        }

    }
}
