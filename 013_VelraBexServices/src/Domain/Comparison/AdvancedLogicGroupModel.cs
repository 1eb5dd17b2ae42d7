/*
 * Decides whether two configurations carry the same logic project files. It first checks which
 * sides have files at all, then compares the two directories by file name and CRC32.
 * GetGroupComparisonStatus replaces the parameter-based status of GroupModel. It handles missing
 * sides first and calls CompareFiles on each side's TemporaryPath only when both sides report
 * files. CompareFiles stops at the first mismatch it finds.
 */
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums.Comparison;
using System;
using System.IO;

namespace VelraBex.Services.Domain.Comparison
{
    internal class AdvancedLogicGroupModel : GroupModel
    {
        /// <summary>
        /// Item1 holds the left configuration and Item2 the right; either may be null.
        /// </summary>
        private Tuple<ConfigurationStructure, ConfigurationStructure> fileNames;

        public AdvancedLogicGroupModel(ConfigurationStructure leftSide, ConfigurationStructure rightSide)
        {
            this.fileNames = new Tuple<ConfigurationStructure, ConfigurationStructure>(leftSide, rightSide);
        }

        public override ComparisonStatus GetGroupComparisonStatus()
        {
            // A null configuration counts the same as one whose PathsToIsagrafFilesExist is false,
            // so two missing sides give Same.
            if (fileNames.Item1 == null || !fileNames.Item1.PathsToIsagrafFilesExist)
            {
                if (fileNames.Item2 == null || !fileNames.Item2.PathsToIsagrafFilesExist)
                {
                    return ComparisonStatus.Same;
                }
                else
                {
                    return ComparisonStatus.RightSirenOnly;
                }
            }

            if (fileNames.Item2 == null || !fileNames.Item2.PathsToIsagrafFilesExist)
            {
                return ComparisonStatus.LeftSirenOnly;
            }

            // Reached only when both sides report files.
            return CompareFiles(fileNames.Item1.TemporaryPath, fileNames.Item2.TemporaryPath);
        }

        private ComparisonStatus CompareFiles(string path1, string path2)
        {
            // Files of the left directory are compared with the right ones, and files present only
            // on the right make the result Different.
            var directory1Path = Path.Combine(path2, ConfigurationStructure.IsagrafFilesDirectoryName);
            var directory0 = new DirectoryInfo(Path.Combine(path1, ConfigurationStructure.IsagrafFilesDirectoryName));
            // When the left directory is missing, the result depends only on whether the right
            // directory exists.
            if (!directory0.Exists)
            {
                if (!new DirectoryInfo(directory1Path).Exists)
                {
                    return ComparisonStatus.Same;
                }

                return ComparisonStatus.Different;
            }

            foreach (var fileInfo0 in directory0.EnumerateFiles())
            {
                var fileInfo1 = new FileInfo(Path.Combine(directory1Path, fileInfo0.Name));
                // Files are matched by name, and a missing right file or a differing CRC32 gives
                // Different. EnumerateFiles without options lists only top-level files, so
                // subdirectories are not compared.
                if (!fileInfo1.Exists || CrcHelper.GetCrc32(fileInfo0) != CrcHelper.GetCrc32(fileInfo1))
                {
                    return ComparisonStatus.Different;
                }
            }

            // The right directory can still be missing here: for example, an existing but empty
            // left directory with no right directory skips both loops and gives Same.
            var directory1 = new DirectoryInfo(directory1Path);
            if (directory1.Exists)
            {
                foreach (var fileInfo1 in directory1.EnumerateFiles())
                {
                    if (!File.Exists(Path.Combine(directory0.FullName, fileInfo1.Name)))
                    {
                        return ComparisonStatus.Different;
                    }
                }
            }

            return ComparisonStatus.Same;
        }
    }
}
