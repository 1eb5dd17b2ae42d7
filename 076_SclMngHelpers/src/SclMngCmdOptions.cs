/*
 * Turns raw command-line options into resolved folders and an input file, supplying defaults where
 * an option is absent. Defaults live under a per-user SclMng folder in the home Documents tree,
 * whose input, output and plugins subfolders are created on demand. The repository falls back
 * first to the registry setting and then to the user input folder. Analyze is the entry point: it
 * resolves repository, output and plugins paths, then searches for the input file using the
 * resolved repository, and packs everything into SclMngCmdOutputOptions. Folders that cannot be
 * found come back as null rather than raising.
 */
using System;
using System.IO;
using SclMng.Core;
using NLog;

namespace SclMng.Helpers
{
    public class SclMngCmdOptions
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// These fragments start and end with a separator and are appended directly to FullName
        /// strings.
        /// </summary>
        private static readonly string SclMngPluginsFolder = @"\plugins\";
        private static readonly string SclMngOutputFolder = @"\output\";
        private static readonly string SclMngInputFolder = @"\input\";
        private static readonly string HomeSclMng = @"\Documents\SclMng\";

        /// <summary>
        /// The folder is built from HomeDrive plus HomePath, e.g. "C:" and "\Users\x" give
        /// "C:\Users\x\Documents\SclMng\", and is created if missing; null is returned only when it
        /// still does not exist after creation.
        /// </summary>
        public static DirectoryInfo GetRootPath()
        {
            DirectoryInfo ret = null;
            DirectoryInfo tempDirectoryInfo = new DirectoryInfo((Environment.GetEnvironmentVariable("HomeDrive") + Environment.GetEnvironmentVariable("HomePath") + HomeSclMng));
            if (tempDirectoryInfo.Exists == false)
            {
                Directory.CreateDirectory(tempDirectoryInfo.FullName);
                // DirectoryInfo caches its state, so without Refresh Exists would still report
                // false after the folder was created.
                tempDirectoryInfo.Refresh();
                if (tempDirectoryInfo.Exists)
                {
                    ret = tempDirectoryInfo;
                }
            }
            else
            {
                ret = tempDirectoryInfo;
            }
            return ret;
        }

        /// <summary>
        /// isOutput true gives the output subfolder, false the input subfolder; either is created
        /// when missing. Returns null only when the root folder is unavailable.
        /// </summary>
        public static DirectoryInfo GetUserSclPath(bool isOutput)
        {
            DirectoryInfo ret = null;
            DirectoryInfo sclmngDir = GetRootPath();

            if (sclmngDir != null)
            {
                string dir = null;
                string tempSclMngFolder = sclmngDir.FullName;
                if (isOutput)
                {
                    dir = tempSclMngFolder + SclMngOutputFolder;
                }
                else
                {
                    dir = tempSclMngFolder + SclMngInputFolder;
                }
                ret = new DirectoryInfo(dir);
                // Exists is read here before the folder is created and the object is not refreshed
                // afterwards, so the returned DirectoryInfo can still report false; GetOutputPath
                // rereads it.
                if (ret.Exists)
                {
                }
                else
                {
                    Directory.CreateDirectory(ret.FullName);
                }
            }
            return ret;
        }

        public static DirectoryInfo GetUserPluginsPath()
        {
            DirectoryInfo ret = null;
            DirectoryInfo sclmngDir = GetRootPath();

            if (sclmngDir != null)
            {
                DirectoryInfo plugin = new DirectoryInfo(sclmngDir.FullName + SclMngPluginsFolder);
                if (plugin.Exists == false)
                {
                    Directory.CreateDirectory(plugin.FullName);
                    plugin.Refresh();
                    if (plugin.Exists)
                    {
                        ret = plugin;
                    }
                }
                else
                {
                    ret = plugin;
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns the first existing file among three tries: input as a path on its own (absolute
        /// or relative to the working directory), then input appended to the repository folder,
        /// then input as a name looked up through an SclRepository built over that folder.
        /// sclRepository is set only when the last step runs. Null input gives null.
        /// </summary>
        private static FileInfo GetInputFileName(string input, DirectoryInfo repositoryPath, out SclRepository sclRepository)
        {
            // input file can be:
            //  input file name -> Uri or relative based on repository path or repository plus type

            FileInfo ret = null;
            FileInfo tmp = null;
            sclRepository = null;

            if (input != null)
            {
                try
                {
                    tmp = new FileInfo(input);
                }
                catch (SystemException)
                {
                    // That is ok try to look in repository
                    tmp = null;
                }
                // try to for full name
                if ((tmp != null) && (tmp.Exists))
                {
                    ret = tmp;
                }
                else
                {
                    // then use repository to find it 
                    try
                    {
                        // A null repositoryPath makes FullName throw NullReferenceException,
                        // which, being a SystemException, is caught like a malformed path.
                        tmp = new FileInfo(repositoryPath.FullName + Path.DirectorySeparatorChar + input);
                    }
                    catch (SystemException)
                    {
                        // That is ok try to look in repository
                        tmp = null;
                    }
                    // try to for full name
                    if ((tmp != null) && (tmp.Exists))
                    {
                        ret = tmp;
                    }
                }
                // else look in repository
                if (ret == null)
                {
                    sclRepository = SclRepository.Create();
                    sclRepository.Add(repositoryPath);

                    SclFileInfo sclElementFileInfo = sclRepository.GetSclFileInfo(input);
                    // A repository match whose file is no longer on disk counts as not found.
                    if ((sclElementFileInfo != null) && (sclElementFileInfo.SclInfo.Exists))
                    {
                        ret = sclElementFileInfo.SclInfo;
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Resolution order matters: the repository must be resolved before the input search, which
        /// looks inside it. Anything that cannot be resolved arrives as null in the result.
        /// </summary>
        public static SclMngCmdOutputOptions Analyze(SclMngCmdInputOptions input)
        {
            bool noerror = true;
            SclMngCmdOutputOptions outOpt = null;
            DirectoryInfo repositoryPath = null;
            FileInfo inputFileName = null;
            string[] transformations = null;
            DirectoryInfo outputPath = null;
            DirectoryInfo pluginsPath = null;
            SclRepository sclRepository = null;


            // -t Transformation(s) a list of substation transformation to apply on the input file (comma seperated)
            //---------------------------------------------------------------------
            if (input.transformationCommaList != null)
            {
                // Split keeps spaces and empty entries: "a, b,," yields "a", " b", "" and "".
                transformations = input.transformationCommaList.Split(new char[] { ',' });
            }

            repositoryPath = GetRepositoryPath (input.Repository);
            outputPath = GetOutputPath (input.OutputPath);
            pluginsPath = GetPluginsPath (input.PluginPath);
            inputFileName = GetInputFileName(input.Input, repositoryPath, out sclRepository);


            if (noerror)
            {
                outOpt = SclMngCmdOutputOptions.Build(repositoryPath, outputPath, input.ForceOutput, transformations, inputFileName, pluginsPath);
            }
            return outOpt;
        }
        public static DirectoryInfo GetPluginsPath(string pluginsPath)
        {
            DirectoryInfo ret=null;
            // Whitespace-only counts as unset here, whereas GetRepositoryPath and GetOutputPath
            // replace only null.
            if (string.IsNullOrWhiteSpace(pluginsPath))
            {
                // The default is a plugins folder next to the running executable.
                pluginsPath = (new FileInfo(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)).DirectoryName + @"/plugins";
            }
            if (!(pluginsPath == null))
            {
                ret = new DirectoryInfo(pluginsPath);
                if (!ret.Exists)
                {
                    // A missing folder is logged at Info level and becomes null.
                    logger.Info("Plugins path not found : {0} (no plugins available)", ret.FullName);
                    ret = null;
                }
            }
            else
            {
                logger.Info("Plugins path not set : (no plugins available)");
            }
            return ret;
        }

        /// <summary>
        /// When null, tries the registry repository folder and then the user input folder, which is
        /// created on demand. A given or derived path that does not exist yields null; only the log
        /// tells a missing folder from an unset one.
        /// </summary>
        public static DirectoryInfo GetRepositoryPath(string repositoryPath)
        {
            DirectoryInfo ret = null;
            if (repositoryPath == null)
            {
                DirectoryInfo dataModelExternalPath = Px34XDataModel.GetRepositoryPath();
                if (dataModelExternalPath != null)
                {
                    repositoryPath = dataModelExternalPath.FullName;
                }
                if (repositoryPath == null)
                {
                    DirectoryInfo tempRepostioryPathDir = GetUserSclPath(false);
                    if (tempRepostioryPathDir != null)
                    {
                        repositoryPath = tempRepostioryPathDir.FullName;
                    }
                }
            }
            if (!(repositoryPath == null))
            {
                ret = new DirectoryInfo(repositoryPath);
                if (!ret.Exists)
                {
                    logger.Info("Repository path not found : {0} (no repository available)", ret.FullName);
                    ret = null;
                }
            }
            else
            {
                logger.Info("Repository path not set : (no repository available)");
            }
            return ret;
        }

        /// <summary>
        /// A given path is created when missing; only null selects the default user output folder.
        /// Returns null when the folder still does not exist after creation.
        /// </summary>
        public static DirectoryInfo GetOutputPath(string outputPath)
        {
            DirectoryInfo ret = null;
            if (outputPath == null)
            {
                DirectoryInfo tempOutputPath = GetUserSclPath(true);
                if (tempOutputPath != null)
                {
                    if (tempOutputPath.Exists == false)
                    {
                        Directory.CreateDirectory(tempOutputPath.FullName);
                        // CreateDirectory does nothing for an existing folder; the new
                        // DirectoryInfo rereads the disk because the object from GetUserSclPath
                        // may hold a stale Exists.
                        tempOutputPath = new DirectoryInfo(tempOutputPath.FullName);
                        if (tempOutputPath.Exists)
                        {
                            ret = tempOutputPath;
                        }
                    }
                    else
                    {
                        ret = tempOutputPath;
                    }
                }
            }
            else
            {
                DirectoryInfo tempRet = new DirectoryInfo(outputPath);
                if (tempRet.Exists)
                {
                    ret = tempRet;
                }
                else
                {
                    Directory.CreateDirectory(tempRet.FullName);
                    tempRet = new DirectoryInfo(tempRet.FullName);
                    if (tempRet.Exists)
                    {
                        ret = tempRet;
                    }
                }
            }
            return ret;
        }

    }

}
