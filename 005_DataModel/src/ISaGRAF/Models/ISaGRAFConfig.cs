/*
 * Loads a configuration folder from disk. The constructor stores the path and the folder name,
 * then scans the folder's files for a network-config file and an isaxml file, and turns each
 * subfolder holding a "_Conf.xtc" file into an ISaGRAFResource. The IsValid, IsaXMLAvailable and
 * IsCompiled flags check the file system again on every read and defer to the chosen Resource.
 * RebuildConfig rescans the same folder, and ExtractAndCombine copies the network config to a
 * destination and then hands off to that resource.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace DataModel.ISaGRAF.Models
{
    public class ISaGRAFConfig : IISaGRAFStructure
    {
        public string ConfigPath { get; }
        public string ConfigName { get; }
        public string Isaxaml { get; private set; }
        public string NetworkConfig { get; private set; }
        /// <summary>
        /// Prefers the resource named "AdvancedLogic", falls back to the first one found, and gives
        /// null when the list is empty.
        /// </summary>
        public ISaGRAFResource Resource => Resources.FirstOrDefault(resource => resource.ResourceName == "AdvancedLogic") ??
                                      Resources.FirstOrDefault();
        public List<ISaGRAFResource> Resources { get; private set; }
        public bool IsValid => !string.IsNullOrEmpty(ConfigPath) && 
                               Directory.Exists(ConfigPath) && 
                               !string.IsNullOrEmpty(NetworkConfig) &&
                               File.Exists(NetworkConfig) &&
                               Resource != null &&
                               Resource.IsValid;

        public bool IsaXMLAvailable => !string.IsNullOrEmpty(Isaxaml) &&
                                       File.Exists(Isaxaml) &&
                                       Resource != null &&
                                       Resource.IsaXMLAvailable;

        public bool IsCompiled => !string.IsNullOrEmpty(NetworkConfig) && File.Exists(NetworkConfig) && 
                                  Resource != null &&
                                  Resource.IsCompiled;

        public ISaGRAFConfig(string configPath)
        {
            ConfigPath = configPath;
            // Trimming a trailing separator lets GetFileName return the last folder name, such as
            // "Plant" for a path ending in "Plant" plus a separator, instead of an empty string.
            ConfigName = Path.GetFileName(configPath.TrimEnd(Path.DirectorySeparatorChar));

            ReadConfig();
        }

        private void ReadConfig()
        {
            // With an empty path, Resources, NetworkConfig and Isaxaml all stay unset.
            if (string.IsNullOrEmpty(ConfigPath))
                return;

            var files = Directory.GetFiles(ConfigPath);
            //Find Network Config XTC
            string networkConfig = files.FirstOrDefault(x => x.Contains("_NetworkConf.xtc"));

            ReadIsaxml(files);

            // NetworkConfig is only replaced when a match is found, so a rescan that finds none
            // keeps the earlier value.
            if (!string.IsNullOrEmpty(networkConfig))
            {
                NetworkConfig = networkConfig;
            }

            string[] resources = Directory.GetDirectories(ConfigPath);
            Resources = new List<ISaGRAFResource>();
            foreach (var resource in resources)
            {
                var resourcePath = Path.Combine(ConfigPath, resource);
                var files2 = Directory.GetFiles(resourcePath);

                // Subfolders that are empty, or that hold no file whose name contains "_Conf.xtc",
                // are not treated as resources.
                if (files2.Length == 0)
                    continue;

                if (!files2.Any(x => x.Contains("_Conf.xtc")))
                    continue;

                Resources.Add(new ISaGRAFResource(resourcePath));
            }
        }

        /// <summary>
        /// Keeps any earlier Isaxaml when no ".isaxml" file is listed, and returns true only if the
        /// path is set and the file still exists.
        /// </summary>
        public bool ReadIsaxml(string[] configFiles)
        {
            //Find isaxml 
            string isaxml = configFiles.FirstOrDefault(x => x.Contains(".isaxml"));
            if (!string.IsNullOrEmpty(isaxml))
            {
                Isaxaml = isaxml;
            }
            return !string.IsNullOrEmpty(Isaxaml) && File.Exists(Isaxaml);
        }

        public string ExtractAndCombine(string destinationFolder)
        {
            // The network config is copied under a fixed file name and overwrites any earlier
            // copy. The copy is skipped when no such file exists, but Resource must still be
            // non-null for the next call.
            var combinedFile = Path.Combine(destinationFolder , "ISPffe0d");
            if (File.Exists(NetworkConfig))
            {
                File.Copy(NetworkConfig, combinedFile , true);
            }

            Resource.ExtractAndCombine(destinationFolder);
            return destinationFolder;
        }

        /// <summary>
        /// Builds a fresh Resources list from disk and returns the IsValid result for that new
        /// state.
        /// </summary>
        public bool RebuildConfig()
        {

            ReadConfig();
            return IsValid;
        }
    }
}
