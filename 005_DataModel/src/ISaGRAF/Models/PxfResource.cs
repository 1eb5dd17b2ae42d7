/*
 * Parses one resource .isaxml into a ResourceFileStructure at construction, logging at debug level
 * any attribute, element or node the schema does not know instead of stopping. CopyTo pushes this
 * resource's sibling files and its parsed content into another resource.
 */
using VelraBex.Common;
using VelraBex.Common.Common.Utils;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    /// <summary>
    /// Read and parse errors are logged and passed on, so no resource is built without its
    /// content.
    /// </summary>
    public class PxfResource
    {
        public PxfResource(string pathToResourceFile)
        {
            try
            {
                ResourceFilePath = pathToResourceFile;

                // The using block closes the stream once deserialization ends, whether it succeeds
                // or throws.
                using (var stream = File.OpenRead(ResourceFilePath))
                {
                    var serializer = new XmlSerializer(typeof(ResourceFileStructure));

                    // XmlSerializer raises these events and skips the unmatched content, so
                    // unknown parts of the file are logged and dropped rather than causing a
                    // failure.
                    serializer.UnknownAttribute += delegate (object sender, XmlAttributeEventArgs args)
                    {
                        EPLogger.Current.Debug(VelraBex.Infrastructure.Enums.LogPrefix.General,
                            "Unknown attribute",
                            null,
                            new object[]
                        {
                            sender,
                            args
                        });
                    };

                    serializer.UnknownElement += delegate (object sender, XmlElementEventArgs args)
                    {
                        EPLogger.Current.Debug(VelraBex.Infrastructure.Enums.LogPrefix.General,
                            "Unknown element",
                            null,
                            new object[]
                            {
                            sender,
                            args
                            });
                    };

                    serializer.UnknownNode += delegate (object sender, XmlNodeEventArgs args)
                    {
                        EPLogger.Current.Debug(VelraBex.Infrastructure.Enums.LogPrefix.General,
                            "Unknown node",
                            null,
                            new object[]
                            {
                                sender,
                                args
                            });
                    };

                    serializer.UnreferencedObject += delegate (object sender, UnreferencedObjectEventArgs args)
                    {
                        EPLogger.Current.Debug(VelraBex.Infrastructure.Enums.LogPrefix.General,
                            "Unreferenced object",
                            null,
                            new object[]
                            {
                                sender,
                                args
                            });
                    };

                    ResourceFileContent = (ResourceFileStructure) serializer.Deserialize(stream);
                }
            }
            catch (System.Exception e)
            {
                EPLogger.Current.Debug(VelraBex.Infrastructure.Enums.LogPrefix.General, "Error occurred when parsing XML file", e);
                throw;
            }
        }

        public string ResourceFilePath { get; }
        
        public string ResourceFileName => Path.GetFileName(ResourceFilePath);

        public ResourceFileStructure ResourceFileContent { get; }

        /// <summary>
        /// Copies every file in this resource's folder except its own .isaxml into other's folder,
        /// replacing same-named files, and does not copy subfolders. The .isaxml is excluded by
        /// exact string match on its path; its content reaches other through
        /// ResourceFileContent.CopyTo instead.
        /// </summary>
        public void CopyTo(PxfResource other)
        {
            foreach (var sourceFilesPath in Directory.EnumerateFiles(Path.GetDirectoryName(ResourceFilePath)).Except(new[] {ResourceFilePath}))
            {

                FileHelper.CopyOrReplaceFile(sourceFilesPath,
                    Path.Combine(Path.GetDirectoryName(other.ResourceFilePath), Path.GetFileName(sourceFilesPath)));
            }

            ResourceFileContent.CopyTo(other.ResourceFileContent);
        }
    }
}
