/*
 * Copies one configuration's ISaGRAF logic files into another configuration's temporary directory
 * and reports whether the target ended up with the same file names. DefaultSignals reads a default
 * resource file structure from a directory next to the entry assembly on first access and keeps
 * it. Copy either copies every source file into the target or, when the source lists none, deletes
 * the target's files. It then calls ReadFiles on the target and compares file names. Any exception
 * in Copy is logged as a warning and reported as false.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;

using DataModel.ISaGRAF.Models;

using VelraBex.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;
using VelraBex.Services.Interfaces;

using RelayCom.VepsetStack;

namespace VelraBex.Services.IsaGraf
{
    public class IsaGrafCopyService : IIsagrafCopyService
    {
        private ResourceFileStructure _defaultSignals;
        public ResourceFileStructure DefaultSignals
        {
            get
            {
                // A null result is not kept, so a later read tries to deserialize again.
                if (_defaultSignals == null)
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(ResourceFileStructure));
                    string path = null;

                    string binPath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
                    // path stays null when the default directory does not exist next to the entry
                    // assembly.
                    if (!string.IsNullOrEmpty(binPath) && Directory.Exists(
                        Path.Combine(binPath, ISaGRAFConsts.DefaultPxfDirectoryPath)))
                    {
                        // app level
                        path = Path.Combine(
                            binPath,
                            ISaGRAFConsts.DefaultPxfDirectoryPath,
                            ISaGRAFConsts.DefaultPxfFileName);
                    }

                    using (var stream = FileHelper.SafeOpenRead(path))
                    {
                        _defaultSignals = serializer.Deserialize(stream) as ResourceFileStructure;
                    }
                }

                return _defaultSignals;
            }
        }

        public bool Copy(ParameterDB sourceParameterDb, ParameterDB targetParameter, IMessageLogger logger)
        {
            try
            {
                // Copy Isagraf
                string targetIsaGRAFDirectory = targetParameter.ConfigurationStructure.P5AdvancedTempPath;
                var pathToSourceIsaGrafLogic = sourceParameterDb.ConfigurationStructure.PathsToIsagrafFiles;
                var pathToTargetIsaGrafLogic = targetParameter.ConfigurationStructure.PathsToIsagrafFiles;
                bool isChangedIsagraf = false;

                // Each source file is copied under its own file name into the target's temporary
                // path, replacing any file of that name already there.
                if (pathToSourceIsaGrafLogic != null && pathToSourceIsaGrafLogic.Count > 0)
                {
                    foreach (string sourceIsaGrafFilename in pathToSourceIsaGrafLogic)
                    {
                        string fileName = Path.GetFileName(sourceIsaGrafFilename);
                        if (fileName != null)
                        {
                            string targetIsaGrafFilename = Path.Combine(targetIsaGRAFDirectory, fileName);
                            FileHelper.CopyOrReplaceFile(sourceIsaGrafFilename, targetIsaGrafFilename);
                            isChangedIsagraf = true;
                        }
                    }
                }
                else if (pathToTargetIsaGrafLogic != null && pathToTargetIsaGrafLogic.Count > 0)
                {
                    // The source has no files, so every file the target still lists is deleted to
                    // match it.
                    foreach (var targetFile in pathToTargetIsaGrafLogic)
                    {
                        File.Delete(targetFile); //newly added file in copying target.
                        isChangedIsagraf = true;
                    }
                }

                // The target list is read again after this call, so the check below uses the
                // refreshed list rather than the one read before copying.
                targetParameter.ConfigurationStructure.ReadFiles();

                EPLogger.Current.Debug(LogPrefix.Common, "Copy Advanced Logic files completed");

                // Example: if source a.xml and b.xml were copied and the target now lists b.xml
                // and a.xml, Copy returns true. If nothing was copied or deleted, it returns false
                // even when the lists match.
                pathToTargetIsaGrafLogic = targetParameter.ConfigurationStructure.PathsToIsagrafFiles;
                // A missing source list becomes an empty name set.
                var sourceFilenames = (sourceParameterDb.ConfigurationStructure.PathsToIsagrafFiles
                    ?.Select(Path.GetFileName)
                    .ToHashSet() ?? Enumerable.Empty<string>().ToHashSet());
                
                // The name sets are compared as sets with SetEquals, so equal names in a
                // different order still match.
                return isChangedIsagraf &&
                       pathToTargetIsaGrafLogic != null && pathToTargetIsaGrafLogic.Select(Path.GetFileName)
                           .ToHashSet()
                           .SetEquals(sourceFilenames);
            }
            catch (Exception e)
            {
                EPLogger.Current.Warn(LogPrefix.Common, $"Error when copying ISaGRAF files", e);
                return false;
            }
        }
    }
}
