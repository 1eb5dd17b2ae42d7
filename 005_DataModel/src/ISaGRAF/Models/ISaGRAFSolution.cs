/*
 * Finds an ISaGRAF solution from a folder path and records where its project files lie. The
 * constructor takes the first .isasln file and parses its first Project line for the project name
 * and the relative .acfproj path. SeekProjectFolder then moves into a same-named subfolder when
 * the .acfproj sits at the top, and ReadIsaxml and ReadConfigurations fill in the file paths,
 * Compile.ic and the first valid ISaGRAFConfig. IsValid, IsBuilt, IsCompiled and IsaXMLAvailable
 * re-check the disk on every read. LoadExportedProject extracts an archive into TmpPath, which
 * UniqueKey makes unique per instance; ExtractAndCombine hands the instance to PXFCreator to build
 * a PXF there, and Dispose deletes TmpPath.
 */
using VelraBex.Common.Common.Utils;
using VelraBex.Common;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using System;
using System.IO;
using System.Linq;

namespace DataModel.ISaGRAF.Models
{
    public class ISaGRAFSolution : IISaGRAFStructure, IDisposable
    {
        /// <summary>
        /// Full path of the folder given at construction; IsValid checks it on every read, whether
        /// or not a solution file was found.
        /// </summary>
        private readonly string solutionPath;

        public ISaGRAFSolution(ISaGRAFInstance isaGrafInstanceRef, string projectPath)
        {
            // Assigned before any early return, so TmpPath and Dispose work even when no solution
            // file is found.
            UniqueKey = Guid.NewGuid();
            IsaGrafInstanceRef = isaGrafInstanceRef;

            solutionPath = Path.GetFullPath(projectPath);
            var directory = FileHelper.GetValidDirectory(solutionPath);
            // When no directory comes back, or no .isasln file is found below, the constructor
            // stops here and SolutionFilePath, SolutionName and every project path stay null.
            if (directory == null)
            {
                return;
            }

            // Only the first .isasln match is used, and GetFiles does not promise any order among
            // several matches.
            var projSln = Directory.GetFiles(directory, "*.isasln").FirstOrDefault();
            if (projSln == null)
            {
                return;
            }

            SolutionFilePath = Path.Combine(directory, projSln);

            var solutionFileName = Path.GetFileName(projSln);
            // The name is everything before the first dot: "Demo.isasln" gives "Demo" and
            // "My.Demo.isasln" gives "My". A dot always exists because the file matched *.isasln.
            SolutionName = solutionFileName.Substring(0, solutionFileName.IndexOf('.'));

            SeekStructureSolutionFile();
        }

        private void SeekStructureSolutionFile()
        {
            try
            {
                // Only the first line containing "Project" anywhere is parsed. An I/O error, or an
                // out-of-range substring on an unexpected line, lands in the catch below and
                // leaves the project paths unset.
                var metLines = File.ReadAllLines(SolutionFilePath).FirstOrDefault(x => x.Contains("Project"));
                if (metLines != null)
                {
                    // ("Demo.isadevice") = ("Demo", "Demo\Demo.acfproj", "{307ED3E6-E129-41A2-9BBC-33854E83E5F9}")
                    var left = metLines.IndexOf("\") = ") + 7;
                    // left is the first character after the 7-character "") = ("" marker, which
                    // ends with the opening quote; right is the closing quote of the project name.
                    var right = metLines.IndexOf("\"", left + 1);

                    // Skips the four characters between the name and the path: the closing quote,
                    // comma, space and opening quote. In ("Demo", "Demo\Demo.acfproj" the quote
                    // after Demo is at right, and right + 4 lands on the D of the path.
                    var projFolderEnd = right + 4;
                    // Closing quote of the relative project path, e.g. the quote after
                    // Demo.acfproj.
                    var normalProjPath = metLines.IndexOf("\"", projFolderEnd + 1);

                    // left is never -1 here because 7 was already added; a missing marker gives
                    // left = 6 and the substring is taken from there.
                    if (left != -1 && right != -1 && projFolderEnd != -1 && normalProjPath != -1)
                    {
                        var projName = metLines.Substring(left, right - left);                          // DemoMLGE
                        var projFolderName = metLines.Substring(projFolderEnd, normalProjPath - projFolderEnd);     // DemoMLGE\DemoMLGE.acfproj
                        var projFilePath = Path.Combine(Path.GetDirectoryName(SolutionFilePath), projFolderName);   // Z:\Projects\DemoSolution\DemoMLGE\DemoMLGE.acfproj
                        // The folder holding the .acfproj is passed on, not the file itself; e.g.
                        // Demo\Demo.acfproj under the solution folder gives <solution>\Demo.
                        SeekProjectFolder(Path.GetDirectoryName(projFilePath), projName);
                    }
                }
            }
            catch (Exception ex)
            {
                EPLogger.Current.Warn(LogPrefix.Dsp, "ISaGRAFSolution.ISaGRAFSolution Could not find valid ISaGRAF project", ex);
            }
        }

        /// <summary>
        /// Records the project folder and switches to a same-named subfolder when the .acfproj lies
        /// at the top. It then fills the project file paths and the configuration from whichever
        /// folder was chosen.
        /// </summary>
        private void SeekProjectFolder(string projectDir, string projectName)
        {
            ProjectDirectoryPath = projectDir;
            var files = Directory.GetFiles(projectDir);

            // Normally the project files are in a sub-folder, not on top directory
            if (files.Any(x => x.Contains(projectName + ".acfproj")))
            {
                // Looks for a subfolder named exactly after the project; if none exists,
                // NestedProjDirectoryPath stays unset and the top-level file list is kept.
                var directories = Directory.GetDirectories(ProjectDirectoryPath, projectName);
                if (directories.Length != 0 && !string.IsNullOrEmpty(directories[0]))
                {
                    NestedProjDirectoryPath = directories[0];
                    files = Directory.GetFiles(NestedProjDirectoryPath);
                }
            }

            // Matching is by substring of the full path, and the first hit wins.
            var prjLibraryPath = files.FirstOrDefault(x => x.Contains("PrjLibrary.mdb"));
            if (!string.IsNullOrEmpty(prjLibraryPath)) 
            {
                PrjLibrary = prjLibraryPath;
            }

            // Both read the folder chosen above: ReadIsaxml takes the file list already gathered,
            // while ReadConfigurations derives it again as NestedProjDirectoryPath ??
            // ProjectDirectoryPath.
            ReadIsaxml(files);
            ReadConfigurations();
        }

        /// <summary>
        /// Takes the first path containing each marker and overwrites a property only when a match
        /// is found, so earlier values survive a list that lacks them. The result is true only when
        /// both the .isaxml and the .target path are set and exist on disk; PrjSummary does not
        /// affect it.
        /// </summary>
        public bool ReadIsaxml(string[] files) 
        {
            var prjIsaxmlPath = files.FirstOrDefault(x => x.Contains(".isaxml"));
            var prjTargetPath = files.FirstOrDefault(x => x.Contains(".target"));
            var prjSummaryPath = files.FirstOrDefault(x => x.Contains("Summary.xml"));

            if (!string.IsNullOrEmpty(prjIsaxmlPath))
            {
                PrjIsaxml = prjIsaxmlPath;
            }

            if (!string.IsNullOrEmpty(prjTargetPath))
            {
                PrjTarget = prjTargetPath;
            }

            if (!string.IsNullOrEmpty(prjSummaryPath))
            {
                PrjSummary = prjSummaryPath;
            }

            return !string.IsNullOrEmpty(PrjIsaxml) && File.Exists(PrjIsaxml) 
                   && !string.IsNullOrEmpty(PrjTarget) && File.Exists(PrjTarget);
        }

        public ISaGRAFInstance IsaGrafInstanceRef { get; }

        public string ProjectDirectoryPath { get; set; }

        public string NestedProjDirectoryPath { get; set; }

        public string SolutionFilePath { get; }

        public string PrjLibrary { get; set; }

        public string PrjIsaxml { get; set; }

        public string PrjTarget { get; set; }
        
        public string PrjSummary { get; set; }

        public string Compile { get; private set; }

        public string SolutionName { get; }

        public ISaGRAFConfig Config { get; private set; }

        /// <summary>
        /// Recomputed from disk on every read. The solution folder must exist, and the result then
        /// comes from PrjLibrary: true only when a PrjLibrary.mdb path was recorded and that file
        /// still exists.
        /// </summary>
        public bool IsValid 
        {
            get
            {
                if (string.IsNullOrEmpty(solutionPath))
                {
                    return false;
                }

                if (!Directory.Exists(solutionPath))
                {
                    return false;
                }

                if (string.IsNullOrEmpty(SolutionFilePath) && File.Exists(SolutionFilePath))
                {
                    return false;
                }

                if (string.IsNullOrEmpty(NestedProjDirectoryPath) && File.Exists(NestedProjDirectoryPath))
                {
                    return false;
                }

                if (!string.IsNullOrEmpty(PrjLibrary))
                {
                    return File.Exists(PrjLibrary);
                }

                return false;
            }
        }

        /// <summary>
        /// True only when a valid configuration was found and the first line of Compile.ic is
        /// exactly "COMPILED"; the file is read again on every access.
        /// </summary>
        public bool IsBuilt
        {
            get
            {
                return Config != null && Config.IsValid && !string.IsNullOrEmpty(Compile) && GetProjectCompilationResult(Compile);
            }
        }

        /// <summary>
        /// Only checks that Compile.ic exists, not what it says; IsBuilt checks the content.
        /// </summary>
        public bool IsCompiled
        {
            get
            {
                return !string.IsNullOrEmpty(Compile) && File.Exists(Compile);
            }
        }

        /// <summary>
        /// Needs the project-level .isaxml and .target on disk plus the configuration's own check;
        /// LoadExportedProject uses it to decide whether the extracted folder is returned.
        /// </summary>
        public bool IsaXMLAvailable 
        {
            get 
            {
                return !string.IsNullOrEmpty(PrjIsaxml) && File.Exists(PrjIsaxml)
                    && !string.IsNullOrEmpty(PrjTarget) && File.Exists(PrjTarget)
                    && Config != null && Config.IsaXMLAvailable;
            }
        }

        public bool AcpError { get; set; }
        
        /// <summary>
        /// Gets the Unique Path for ISaGRAF Configuration generation purpose.
        /// </summary>
        public string TmpPath => Path.Combine(DirectoryHelper.GetTemporaryStorageDirectory(), "ISaGRAF", "GenFiles", UniqueKey.ToString());

        /// <inheritdoc/>
        public Guid UniqueKey { get; }

        /// <summary>
        /// Scans the project folder again for Compile.ic and a valid configuration, then reports
        /// IsBuilt. Compile and Config are replaced only when a new match is found, so earlier
        /// values persist otherwise.
        /// </summary>
        public bool RebuildConfig() 
        {
            ReadConfigurations();
            return IsBuilt;
        }

        public string LoadExportedProject(string filePath)
        {
            if (File.Exists(filePath))
            {
                // GenerateTempFolder wipes anything already in this instance's TmpPath, so each
                // import starts from an empty folder.
                GenerateTempFolder();
                var folder = TmpPath;
                try
                {
                    IoC.Resolve<IArchiveIsagrafCreator>().Decompress(filePath, folder);
                    var innerFiles = Directory.GetFiles(folder);
                    // Top-level archive files override the project-level .isaxml, .target and
                    // Summary.xml paths found at construction. The boolean result is not needed
                    // because IsaXMLAvailable is checked at the end.
                    _ = ReadIsaxml(innerFiles);

                    foreach (var innerDirectory in Directory.GetDirectories(folder))
                    {
                        var configFiles = Directory.GetFiles(innerDirectory);
                        if (configFiles.Any(x => x.Contains(".isaxml")))
                        {
                            // Config must already have been set by ReadConfigurations; with a null
                            // Config this throws, and the catch below deletes the folder.
                            Config.ReadIsaxml(configFiles);
                        }

                        foreach (var resourceDirectory in Directory.GetDirectories(innerDirectory))
                        {
                            // Each second-level folder is treated as a resource folder, and every
                            // such folder is handed in turn to the single Config.Resource.
                            var resourceFiles = Directory.GetFiles(resourceDirectory);
                            Config.Resource.ReadIsaxml(resourceFiles);
                            Config.Resource.ReadPouFiles(resourceFiles);
                        }
                    }

                    // When the extracted content is incomplete, null is returned but the folder
                    // stays in place until Dispose or the next GenerateTempFolder.
                    if (IsaXMLAvailable)
                    {
                        return folder;
                    }
                }
                catch (Exception ex)
                {
                    EPLogger.Current.Warn(LogPrefix.Dsp, "ISaGRAFSolution.LoadExportedProject Could not extract PXF file. Tmp folder " + folder, ex);
                    Directory.Delete(folder, true);
                }
            }

            return null;
        }

        /// <summary>
        /// Uses the nested project folder when one was found. Compile.ic is looked up by substring
        /// among its files. The first subfolder that holds a _NetworkConf.xtc or .isaxml file and
        /// yields a valid ISaGRAFConfig becomes Config, and later candidates are not examined.
        /// </summary>
        private void ReadConfigurations()
        {
            var projectDirPath = NestedProjDirectoryPath ?? ProjectDirectoryPath;
            if (string.IsNullOrEmpty(projectDirPath))
            {
                return;
            }

            // Get compilation result
            var ticFiles = Directory.GetFiles(projectDirPath);
            var compilePath = ticFiles.FirstOrDefault(x => x.Contains("Compile.ic"));
            if (!string.IsNullOrEmpty(compilePath))
            {
                Compile = compilePath;
            }

            // Collect ISaGRAFConfig based on _NetworkConf.xtc or .isaxml
            var subDirs = Directory.GetDirectories(projectDirPath);
            
            foreach (var subDirectory in subDirs)
            {
                var subFiles = Directory.GetFiles(subDirectory);
                if (subFiles.Any(x => x.Contains("_NetworkConf.xtc") || x.Contains(".isaxml")))
                {
                    var conf = new ISaGRAFConfig(subDirectory);
                    if (conf.IsValid)
                    {
                        Config = conf;
                        return;
                    }
                } 
            }            
        }

        public string ExtractAndCombine(string destinationFolder = null)
        {
            // Priority: an explicit destination, else the existing TmpPath reused with its content
            // (e.g. after LoadExportedProject), else a freshly created TmpPath.
            var folder = destinationFolder ?? (Directory.Exists(TmpPath) ? TmpPath : GenerateTempFolder());
            try
            {
                Config?.ExtractAndCombine(folder);

                var pxfCreator = new PXFCreator(folder, this);
                // The folder is returned whatever CreatePXF reports; only an exception escaping it
                // gives null.
                pxfCreator.CreatePXF(IoC.Resolve<IArchiveIsagrafCreator>());

                return folder;
            }
            catch (Exception ex)
            {
                EPLogger.Current.Warn(LogPrefix.Dsp, "ISaGRAFSolution.ExtractAndCombine Could not extract TIC and PXF files. Tmp folder " + folder, ex);
            }
            return null;
        }

        /// <summary>
        /// Deletes and recreates this instance's TmpPath, discarding earlier extracted or generated
        /// files, and returns the path.
        /// </summary>
        private string GenerateTempFolder()
        {
            var tmpPath = TmpPath;
            if (Directory.Exists(tmpPath))
            {
                Directory.Delete(tmpPath, true);
            }

            Directory.CreateDirectory(tmpPath);

            return tmpPath;
        }

        /// <summary>
        /// Reads only the first line, so a missing or empty file leaves content empty and gives
        /// false. The comparison is exact and case-sensitive, so "compiled" or a trailing space
        /// also gives false.
        /// </summary>
        public static bool GetProjectCompilationResult(string compilePath)
        {
            var content = string.Empty;
            if (File.Exists(compilePath))
            {
                using (var sr = new StreamReader(compilePath))
                {
                    if (sr.Peek() >= 0)
                    {
                        content = sr.ReadLine();
                    }
                }
            }

            return content == "COMPILED";
        }

        /// <summary>
        /// Removes only this instance's TmpPath. Failures are logged rather than thrown, so a
        /// locked folder does not make Dispose throw.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (Directory.Exists(TmpPath))
                {
                    Directory.Delete(TmpPath, true);
                }
            }
            catch (Exception ex)
            {
                EPLogger.Current.Warn(LogPrefix.Dsp, "ISaGRAFSolution.Dispose Could not remove Temp folder " + TmpPath, ex);
            }
        }

    }
}
