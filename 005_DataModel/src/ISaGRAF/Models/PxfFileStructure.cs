/*
 * Opens an extracted PXF folder and reads it top-down: the first .target file, Summary.xml, the
 * project file that Summary.xml names, and one PxfConfiguration per named configuration in that
 * project file. Every path built from file content is checked to stay inside the extracted folder.
 * A structure is valid when it has exactly one configuration and that configuration is valid.
 * CopyTo overlays this structure's files onto another extracted structure, and DeletePxfDirectory
 * removes the extracted folder.
 */
using VelraBex.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Services;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    public class PxfFileStructure
    {
        public string TargetFileName { get; }

        public SummaryFile SummaryFile { get; }

        public IsaGrafProjectFile ProjectFile { get; }

        public IReadOnlyCollection<PxfConfiguration> Configurations { get; }

        public bool IsValid
        {
            get
            {
                if (Configurations.Count == 1)
                {
                    return Configurations.All(config => config.IsValid);
                }

                return false;
            }
        }

        /// <summary>
        /// Full local path to Pxf directory
        /// </summary>
        public string PxfDirectory { get; set; }

        public PxfFileStructure(string pathToDecompressedPxfFile)
        {
            PxfDirectory = pathToDecompressedPxfFile;
            // First throws when no .target file is found, so construction fails on a folder
            // without one.
            TargetFileName = FileHelper.SafeGetAllFiles(pathToDecompressedPxfFile, "*.target").First();

            var summaryFileSerializer = new XmlSerializer(typeof(SummaryFile));
            var summaryFilePath = Path.Combine(pathToDecompressedPxfFile, "Summary.xml");
            using (var fileStream = FileHelper.SafeOpenRead(summaryFilePath))
            {
                SummaryFile = (SummaryFile) summaryFileSerializer.Deserialize(fileStream);
                SummaryFile.PathToFile = summaryFilePath;
            }

            var projectFileFileSerializer = new XmlSerializer(typeof(IsaGrafProjectFile));

            // The project file name comes from Summary.xml, so it is checked like every other path
            // derived from file content.
            var projectFilePath = Path.Combine(pathToDecompressedPxfFile, SummaryFile.ProjectFile);
            EnsureInsideDirectory(pathToDecompressedPxfFile, projectFilePath);

            using (var fileStream = FileHelper.SafeOpenRead(projectFilePath))
            {
                ProjectFile = (IsaGrafProjectFile) projectFileFileSerializer.Deserialize(fileStream);
                ProjectFile.FileName = projectFilePath;
            }

            var configs = new List<PxfConfiguration>();
            foreach (var projectFileConfiguration in ProjectFile.Configurations)
            {
                // Configurations without a Name are skipped rather than rejected.
                if (projectFileConfiguration.Name != null)
                {
                    var configFilePath = Path.Combine(pathToDecompressedPxfFile,
                        projectFileConfiguration.Name, projectFileConfiguration.Name + ".isaxml");
                    EnsureInsideDirectory(pathToDecompressedPxfFile, configFilePath);
                    EnsureInsideDirectory(pathToDecompressedPxfFile, Path.GetDirectoryName(configFilePath));
                    var config = new PxfConfiguration(configFilePath);
                    configs.Add(config);
                }
            }

            Configurations = configs.AsReadOnly();
        }

        private static void EnsureInsideDirectory(string baseDirectory, string path)
        {
            var basePath = Path.GetFullPath(baseDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            if (!Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidDataException("Path '" + path + "' is outside of '" + baseDirectory + "'.");
            }
        }

        /// <summary>
        /// Extracts into a uniquely named "extractionDirectory" folder beside the archive, so each
        /// archive gets its own location.
        /// </summary>
        public static PxfFileStructure GetPxfFileStructure(string pxfFileName)
        {
            // The "N" format gives 32 hexadecimal digits without hyphens. The folder is not
            // removed here and remains until DeletePxfDirectory.
            var extractionDirectory = Path.Combine(Path.GetDirectoryName(pxfFileName), "extractionDirectory_" + Guid.NewGuid().ToString("N"));
            IoC.Resolve<IArchiveIsagrafCreator>().Decompress(pxfFileName, extractionDirectory);

            return new PxfFileStructure(extractionDirectory);
        }

        public void CopyTo(PxfFileStructure other)
        {
            // Top-level files are copied first, replacing same-named files in other.
            foreach (var filePath in Directory.EnumerateFiles(PxfDirectory))
            {
                FileHelper.CopyOrReplaceFile(filePath, Path.Combine(other.PxfDirectory, Path.GetFileName(filePath)));
            }

            // The loop is driven from the other structure: each of its configurations is paired
            // with one here whose resource file name is equal. When that configuration has no
            // AdvancedLogic resource, or no partner is found, its whole configuration folder is
            // deleted from other.
            foreach (var config in other.Configurations)
            {
                var matchingConfiguration = Configurations.FirstOrDefault(configuration => 
                                                                            config.Resource != null &&
                                                                            configuration.Resource?.ResourceFileName == config.Resource.ResourceFileName);

                if (matchingConfiguration != null)
                {
                    matchingConfiguration.CopyTo(config);
                }
                else
                {
                    Directory.Delete(Path.GetDirectoryName(config.PathToConfigIsaXml), true);
                }
            }
        }

        /// <summary>
        /// After deletion PxfDirectory is null, and since Directory.Exists returns false for null,
        /// a second call does nothing. If the folder is already gone, PxfDirectory keeps its value.
        /// </summary>
        public void DeletePxfDirectory()
        {
            if (Directory.Exists(PxfDirectory))
            {
                Directory.Delete(PxfDirectory, true);
                PxfDirectory = null;
            }
        }
    }
}
