using System;
using System.IO;
using System.Linq;
using System.Threading;
using JaldeMex.SoftwareUpdate;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class ConfigFilesTests
    {
        [Fact]
        public void LegacyFolderIsReadAfterTheMainFolderAndWatched()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                string legacy = Path.Combine(sandbox.Root, "legacy");
                Guid shared = Guid.NewGuid();
                Guid legacyOnly = Guid.NewGuid();
                Sandbox.WriteProduct(sandbox.ConfigDirectory, "a.xml", shared, "1.0a", "Main entry");
                Sandbox.WriteProduct(legacy, "a.xml", shared, "1.0A", "Legacy entry");
                Sandbox.WriteProduct(legacy, "b.xml", legacyOnly, "4.2", "Legacy only");
                File.WriteAllText(Path.Combine(legacy, "broken.xml"), "<Product Version=\"1\" />");
                string oldLegacy = ConfigFilesReader.GetLegacyXmlConfigDirectory();
                ConfigFilesReader.SetLegacyXmlConfigDirectory(legacy);
                try
                {
                    UpdateManager.UseConfiguredProducts();
                    Assert.Equal(new[] { "Main entry", "Legacy only" }, UpdateManager.CheckedProducts.Select(p => p.DisplayName));

                    ManualResetEventSlim updated = new ManualResetEventSlim();
                    EventHandler onUpdated = (s, e) => updated.Set();
                    UpdateManager.ConfiguredProductsUpdated += onUpdated;
                    try
                    {
                        Sandbox.WriteProduct(legacy, "c.xml", Guid.NewGuid(), "7", "Added later");
                        Assert.True(updated.Wait(TimeSpan.FromSeconds(20)));
                    }
                    finally
                    {
                        UpdateManager.ConfiguredProductsUpdated -= onUpdated;
                    }
                    Assert.Contains("Added later", UpdateManager.CheckedProducts.Select(p => p.DisplayName));
                }
                finally
                {
                    ConfigDirWatcher.StopWatchingForUnitTestsOnly();
                    ConfigFilesReader.SetLegacyXmlConfigDirectory(oldLegacy);
                }
            }
        }

        [Fact]
        public void LegacyFolderIsReadWhenTheMainFolderIsMissing()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                string legacy = Path.Combine(sandbox.Root, "legacy");
                Sandbox.WriteProduct(legacy, "b.xml", Guid.NewGuid(), "4.2", "Legacy only");
                Directory.Delete(sandbox.ConfigDirectory);
                string oldLegacy = ConfigFilesReader.GetLegacyXmlConfigDirectory();
                ConfigFilesReader.SetLegacyXmlConfigDirectory(legacy);
                try
                {
                    UpdateManager.UseConfiguredProducts();
                    Assert.Equal(new[] { "Legacy only" }, UpdateManager.CheckedProducts.Select(p => p.DisplayName));
                }
                finally
                {
                    ConfigDirWatcher.StopWatchingForUnitTestsOnly();
                    ConfigFilesReader.SetLegacyXmlConfigDirectory(oldLegacy);
                }
            }
        }
    }
}
