using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using Microsoft.Win32;
using Xunit;

namespace Tools.Tests
{
    public class InstallerToolsTests
    {
        [Fact]
        public void AssemblyBindingUpdaterPointsEachCodeBaseIntoTheInstallFolder()
        {
            string folder = Tool.NewFolder();
            string config = Path.Combine(folder, "app.config");
            File.WriteAllText(config,
                "<configuration><runtime><assemblyBinding xmlns=\"urn:schemas-microsoft-com:asm.v1\">" +
                "<dependentAssembly><assemblyIdentity name=\"A\" /><codeBase version=\"1.0.0.0\" href=\"C:\\old\\A.dll\" /></dependentAssembly>" +
                "<dependentAssembly><assemblyIdentity name=\"B\" /><codeBase version=\"1.0.0.0\" href=\"C:\\old\\lib\\B.dll\" /></dependentAssembly>" +
                "</assemblyBinding></runtime></configuration>");
            string install = Path.Combine(folder, "install");
            string output;

            Assert.Equal(0, Tool.Run("Melrovex.Tools.IEDCAssemblyBindingPathsUpdater.exe", new[] { config, install }, out output));

            XmlDocument doc = new XmlDocument();
            doc.Load(config);
            XmlNodeList codeBases = doc.GetElementsByTagName("codeBase");
            Assert.Equal(Path.Combine(install, "A.dll"), codeBases[0].Attributes["href"].Value);
            Assert.Equal(Path.Combine(install, "B.dll"), codeBases[1].Attributes["href"].Value);
        }

        [Fact]
        public void AclUtilityRejectsBadCommandLinesAndUnreadableListings()
        {
            string folder = Tool.NewFolder();
            string log = Path.Combine(folder, "acl.log");
            string output;

            Assert.Equal(Tool.Code(-1), Tool.Run("ACLManipUtil.exe", new[] { folder, log, "OTHER" }, out output));
            Assert.False(File.Exists(log));
            Assert.Equal(Tool.Code(-3), Tool.Run("ACLManipUtil.exe", new[] { Path.Combine(folder, "missing.txt"), log, "listing" }, out output));
            Assert.Contains("Unable to read content of the listing file", File.ReadAllText(log));
        }

        [Fact]
        public void AclUtilityProcessesEachEntryOfAUnicodeListing()
        {
            string folder = Tool.NewFolder();
            string file = Path.Combine(folder, "Some File.txt");
            File.WriteAllText(file, "x");
            string missing = Path.Combine(folder, "missing");
            string listing = Path.Combine(folder, "listing.txt");
            File.WriteAllLines(listing, new[] { file, missing }, Encoding.Unicode);
            string log = Path.Combine(folder, "logs", "acl.log");
            string output;

            int code = Tool.Run("ACLManipUtil.exe", new[] { listing, log, "LISTING" }, out output);

            string text = File.ReadAllText(log);
            Assert.Contains("Path target is neither file nor directory (path is probably invalid). Path: '" + missing + "'", text);
            Assert.Contains("for '" + file + "'", text);
            // Windows purges the rules of the file (success with a warning for the missing path);
            // elsewhere the ACL of a file can't be read, so nothing is modified.
            if (text.Contains("ACL manipulation successful for '" + file + "'"))
                Assert.Equal(1, code);
            else
                Assert.Equal(Tool.Code(-2), code);
        }

        [Fact]
        public void FirewallToolAddsAndRemovesTheApplicationException()
        {
            string folder = Tool.NewFolder();
            string app = Path.Combine(folder, "Studio.exe");
            File.WriteAllText(app, "");
            string log = Path.Combine(folder, "logs", "firewall.log");
            string output;

            Assert.Equal(0, Tool.Run("Melrovex.Tools.WinFirewallExceptionsAdder.exe", new[] { log, "add", app, "FennoZa S1 Studio" }, out output));
            Assert.Equal(0, Tool.Run("Melrovex.Tools.WinFirewallExceptionsAdder.exe", new[] { log, "REMOVE", app }, out output));
            Assert.Equal(0, Tool.Run("Melrovex.Tools.WinFirewallExceptionsAdder.exe", new[] { log, "add", Path.Combine(folder, "none.exe"), "None" }, out output));

            string text = File.ReadAllText(log);
            Assert.Contains("Windows Firewall exception succesfully created for FennoZa S1 Studio.", text);
            Assert.Contains("Windows Firewall exception succesfully removed for path: " + app + ".", text);
            Assert.Contains("Specified path is invalid (path: " + Path.Combine(folder, "none.exe") + ")", text);
        }

        [Fact]
        public void ComPlusUtilityRegistersThroughTheToolsOfTheFrameworkInstallPath()
        {
            string folder = Tool.NewFolder();
            string assembly = Path.Combine(folder, "Service.dll");
            File.WriteAllText(assembly, "");
            string log = Path.Combine(folder, "reg.log");
            string output;
            const string keyName = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client";
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyName))
            {
                object previous = key.GetValue("InstallPath");
                key.SetValue("InstallPath", System.AppDomain.CurrentDomain.BaseDirectory);
                key.Flush();
                try
                {
                    Assert.Equal(0, Tool.Run("COMPlusRegistrationUtil.exe", new[] { "install", assembly, "10", log }, out output));
                    Assert.Equal(0, Tool.Run("COMPlusRegistrationUtil.exe", new[] { "Uninstall", assembly, "10", log }, out output));
                }
                finally
                {
                    if (previous == null)
                        key.DeleteValue("InstallPath");
                    else
                        key.SetValue("InstallPath", previous);
                }
            }

            string text = File.ReadAllText(log);
            Assert.Contains("RegAsm " + assembly + " /codebase", text);
            Assert.Contains("RegSvcs " + assembly + "\n", text);
            Assert.Contains("RegSvcs /u " + assembly, text);
            Assert.Contains("Application closed. Status code: '0'.", text);
        }

        [Fact]
        public void ComPlusUtilityRejectsBadArguments()
        {
            string folder = Tool.NewFolder();
            string assembly = Path.Combine(folder, "Service.dll");
            File.WriteAllText(assembly, "");
            string log = Path.Combine(folder, "reg.log");
            string output;

            Assert.Equal(Tool.Code(-1), Tool.Run("COMPlusRegistrationUtil.exe", new[] { "install", assembly }, out output));
            Assert.Equal(Tool.Code(-2), Tool.Run("COMPlusRegistrationUtil.exe", new[] { "install", assembly, "9", log }, out output));
            Assert.Equal(Tool.Code(-3), Tool.Run("COMPlusRegistrationUtil.exe", new[] { "install", Path.Combine(folder, "none.dll"), "10", log }, out output));
            Assert.Equal(Tool.Code(-4), Tool.Run("COMPlusRegistrationUtil.exe", new[] { "register", assembly, "10", log }, out output));
        }

        [Fact]
        public void LauncherRunsTheDeployedMonitoringWithItsArgumentsAndCleansUp()
        {
            string temp = Tool.NewFolder();
            string output;

            int code = Tool.Run("Monitoring.exe", new[] { "-port", "COM1" }, out output,
                new Dictionary<string, string> { { "TMPDIR", temp }, { "TEMP", temp }, { "TMP", temp } });

            Assert.Equal(0, code);
            Assert.Contains("Monitoring started with: -port COM1", output);
            Assert.Contains("Deployed: ACommon.ini", output);
            Assert.Contains("Deployed: ASettingsDlg English.dll", output);
            Assert.Empty(Directory.GetFileSystemEntries(temp));
        }
    }
}
