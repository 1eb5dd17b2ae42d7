/*
 * Loads one configuration .isaxml from an extracted PXF and creates a PxfResource for each
 * resource element it lists, at <configFolder>\<Name>\<Name>.isaxml, after checking that path
 * stays inside the configuration folder. Only a resource whose file is named AdvancedLogic counts,
 * and the configuration is valid when that is its one and only resource. CopyTo transfers this
 * configuration's folder files, then that resource, into another configuration.
 */
using VelraBex.Common.Common.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models 
{
    public class PxfConfiguration
    {
        public string PathToConfigIsaXml { get; }
        
        public IsaGrafConfigurationFileStructure ConfigurationFileStructure { get; }
        
        public List<PxfResource> Resources { get; }
        
        /// <summary>
        /// Matches the file name without extension exactly, so AdvancedLogic.isaxml matches and
        /// advancedlogic.isaxml does not.
        /// </summary>
        public PxfResource Resource => Resources.FirstOrDefault(resource =>
                                  Path.GetFileNameWithoutExtension(resource.ResourceFileName) == "AdvancedLogic");
        
        public bool IsValid => Resources.Count == 1 && Resource != null;

        public PxfConfiguration(string pathToConfigurationFile)
        {
            Resources = new List<PxfResource>();

            PathToConfigIsaXml = pathToConfigurationFile;
            
            var serializer = new XmlSerializer(typeof(IsaGrafConfigurationFileStructure));
            using (var fileStream = FileHelper.SafeOpenRead(PathToConfigIsaXml))
            {
                ConfigurationFileStructure = (IsaGrafConfigurationFileStructure) serializer.Deserialize(fileStream);

                foreach (var resourceElement in ConfigurationFileStructure.Resource)
                {
                    var configDirectory = Path.GetDirectoryName(pathToConfigurationFile);
                    // A Name such as ..\x or a rooted path would leave the folder. Both the file
                    // and its folder are checked, so either form throws InvalidDataException
                    // before that resource is opened.
                    var resourceFilePath = Path.Combine(configDirectory, resourceElement.Name, resourceElement.Name + ".isaxml");
                    EnsureInsideDirectory(configDirectory, resourceFilePath);
                    EnsureInsideDirectory(configDirectory, Path.GetDirectoryName(resourceFilePath));
                    Resources.Add(new PxfResource(resourceFilePath));
                }
            }
        }

        private static void EnsureInsideDirectory(string baseDirectory, string path)
        {
            // The trailing separator keeps a sibling with a longer name from passing: base
            // C:\pxf\Cfg accepts C:\pxf\Cfg\R but not C:\pxf\Cfg2\R. The comparison ignores case.
            var basePath = Path.GetFullPath(baseDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            if (!Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidDataException("Path '" + path + "' is outside of '" + baseDirectory + "'.");
            }
        }

        public void CopyTo(PxfConfiguration pxfConfiguration)
        {
            // Only files directly in the configuration folder are copied, replacing same-named
            // files in the target folder; subfolders are left to the resource copy below.
            foreach (var filePath in Directory.EnumerateFiles(Path.GetDirectoryName(PathToConfigIsaXml)))
            {
                FileHelper.CopyOrReplaceFile(filePath, Path.Combine(Path.GetDirectoryName(pxfConfiguration.PathToConfigIsaXml), Path.GetFileName(filePath)));
            }

            PxfResource thisResource = Resource;
            PxfResource otherResource = pxfConfiguration.Resource;

            if (thisResource != null && otherResource != null)
            {
                thisResource.CopyTo(otherResource);
            }
        }
    }
}
