using System;
using System.IO;
using JaldeMex.SoftwareUpdate;
using Microsoft.Win32;
using SesuContracts;
using Xunit;

namespace JaldeMex.Tests
{
    [CollectionDefinition("JaldeMex", DisableParallelization = true)]
    public class JaldeMexCollection
    {
    }

    /// <summary>
    /// A temp folder that stands for the machine: the agent's data folder (XDG_DATA_HOME), the
    /// product configuration folder (relative to the working folder, as the common program files
    /// folder is empty here) and the agent's registry settings.
    /// </summary>
    public sealed class Sandbox : IDisposable
    {
        private readonly string oldDirectory = Environment.CurrentDirectory;
        private readonly string oldDataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME");

        public Sandbox()
        {
            Root = Path.Combine(Path.GetTempPath(), "jaldemex-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Root);
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"));
            Environment.CurrentDirectory = Root;
            Directory.CreateDirectory(ConfigFilesReader.SesuConfigDirectoryPath);
            Registry.CurrentUser.DeleteSubKeyTree(SesuBrick.Constants.RegistryPath, false);
        }

        public string Root { get; }

        public string ConfigDirectory => Path.Combine(Root, ConfigFilesReader.SesuConfigDirectoryPath);

        public static void WriteProduct(string directory, string fileName, Guid code, string version, string name)
        {
            Directory.CreateDirectory(directory);
            File.WriteAllText(Path.Combine(directory, fileName),
                "<?xml version=\"1.0\"?><Product Code=\"" + code.ToString("B") + "\" Version=\"" + version + "\" DisplayName=\"" + name + "\" />");
        }

        public static void WriteUpdates(string dataFile, params UpdateDescription[] updates)
        {
            UpdateDescriptionList list = new UpdateDescriptionList();
            list.Updates.AddRange(updates);
            using (FileStream stream = File.Create(dataFile))
            {
                global::SesuUtilities.ContractSerializer.Write(list, stream);
            }
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = oldDirectory;
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", oldDataHome);
            Registry.CurrentUser.DeleteSubKeyTree(SesuBrick.Constants.RegistryPath, false);
            try
            {
                Directory.Delete(Root, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
