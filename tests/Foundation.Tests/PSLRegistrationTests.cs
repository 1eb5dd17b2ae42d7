using System;
using System.IO;
using Melrovex.Diagnostics;
using Microsoft.Win32;
using Studio.Diagnostics;
using Xunit;

namespace Foundation.Tests
{
    /// <summary>
    /// The PSL COM registration in Mono's registry, with the install folder in a temp folder.
    /// </summary>
    public class PSLRegistrationTests : IDisposable
    {
        private const string EDITOR_SERVER_KEY = @"CLSID\{13BF7353-851B-4FC7-9C62-382BBBDC4E0F}";
        private const string PROXY_CLSID = "{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}";

        private readonly string mBinDir = AppDomain.CurrentDomain.BaseDirectory;
        private readonly string mInstallDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        private readonly string mOldPath = Melrovex.Registry.AppRegistry.GetValueAsString("Path");

        public PSLRegistrationTests()
        {
            // Installed: the editor and its proxy/stub; the proxy/stub is registered, the editor is not.
            string pslDir = Path.Combine(mInstallDir, "Courier", "PSL");
            Directory.CreateDirectory(pslDir);
            File.Copy(Path.Combine(mBinDir, "PSL Editor.exe"), Path.Combine(pslDir, "PSL Editor.exe"));
            File.WriteAllText(Path.Combine(pslDir, "IPSLEdProxyStub.dll"), string.Empty);
            SetValue(Registry.LocalMachine, Melrovex.Registry.AppRegistry.RegistryKeyName, "Path", mInstallDir);

            string proxyKey = @"CLSID\" + PROXY_CLSID;
            SetValue(Registry.ClassesRoot, proxyKey + @"\InProcServer32", string.Empty, Path.Combine(mInstallDir, @"Courier\PSL\IPSLEdProxyStub.dll"));
            SetValue(Registry.ClassesRoot, proxyKey + @"\InProcServer32", "ThreadingModel", "Both");
            SetValue(Registry.ClassesRoot, proxyKey, string.Empty, "PSFactoryBuffer");
            string[,] interfaces = { { "{20E25AE3-8AF3-4122-B8D1-CD91ADDDDE01}", "IPSLEdRemote", "10" },
                                     { "{87FA7ED9-65ED-4BD7-B112-ACDAAA6B994F}", "IPSLEdRemote2", "13" },
                                     { PROXY_CLSID, "IPSLEdRemote3", "16" } };
            for (int i = 0; i < interfaces.GetLength(0); i++)
            {
                string interfaceKey = @"SOFTWARE\Classes\Interface\" + interfaces[i, 0];
                SetValue(Registry.LocalMachine, interfaceKey, string.Empty, interfaces[i, 1]);
                SetValue(Registry.LocalMachine, interfaceKey + @"\NumMethods", string.Empty, interfaces[i, 2]);
                SetValue(Registry.LocalMachine, interfaceKey + @"\ProxyStubClsid32", string.Empty, PROXY_CLSID);
            }
            Registry.ClassesRoot.DeleteSubKeyTree(EDITOR_SERVER_KEY, false);
        }

        public void Dispose()
        {
            SetValue(Registry.LocalMachine, Melrovex.Registry.AppRegistry.RegistryKeyName, "Path", mOldPath);
            Directory.Delete(mInstallDir, true);
        }

        /// <summary>
        /// Writes through to Mono's registry files at once, so that a started process sees it.
        /// </summary>
        private static void SetValue(RegistryKey root, string keyName, string valueName, string value)
        {
            using (RegistryKey key = root.CreateSubKey(keyName))
            {
                key.SetValue(valueName, value);
                key.Flush();
            }
        }

        private static int RunRegistryFixer(params string[] args)
        {
            try
            {
                Studio.RegistryFixer.Program.Main(args);
                return Environment.ExitCode;
            }
            finally
            {
                Environment.ExitCode = 0;
            }
        }

        [Fact]
        public void IssueIsDetectedAndFixed()
        {
            PSLRegistryFixabeIssue issue = new PSLRegistryFixabeIssue();

            Assert.True(issue.Detect());
            Assert.Equal(IssueStatus.RepairNeed, issue.Status);
            Assert.True(issue.Fix());
            Assert.Equal(IssueStatus.Fixed, issue.Status);
            Assert.False(new PSLRegistryFixabeIssue().Detect());
        }

        [Fact]
        public void WithoutTheInstallPathTheIssueReportsItAndIsNotFixed()
        {
            SetValue(Registry.LocalMachine, Melrovex.Registry.AppRegistry.RegistryKeyName, "Path", string.Empty);
            PSLRegistryFixabeIssue issue = new PSLRegistryFixabeIssue();

            Assert.True(issue.Detect());
            Assert.Equal(IssueStatus.Error, issue.Status);
            Assert.False(issue.Fix());
            Assert.Equal("Tortenor Studio is not installed.", issue.Message);
            Assert.Equal(-1, RunRegistryFixer("fix"));
        }

        [Fact]
        public void RegistryFixerFixesTheRegistration()
        {
            Assert.True(new PSLRegistryFixabeIssue().Detect());
            Assert.True(PSLRegistryFixingTool.Execute(mBinDir));
            Assert.False(new PSLRegistryFixabeIssue().Detect());
        }

        [Fact]
        public void RegistryFixerReturnsItsErrorCodes()
        {
            Assert.Equal(-2, RunRegistryFixer("repair"));
            Assert.Equal(-3, RunRegistryFixer());

            // Without the editor there is nothing to register it.
            File.Delete(Path.Combine(mInstallDir, "Courier", "PSL", "PSL Editor.exe"));
            Assert.Equal(-1, RunRegistryFixer("fix"));
        }
    }
}
