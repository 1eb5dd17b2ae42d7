using System.Collections.Generic;
using System.IO;
using System.Xml;
using Xunit;

namespace Tools.Tests
{
    public class PreferencesUpdaterTests
    {
        private const string Exe = "LANRATEC.Tools.PreferencesUpdater.exe";

        [Fact]
        public void BacksUpRestoresToANewVersionAndDeletesThePreferences()
        {
            string root = Tool.NewFolder();
            string appData = Path.Combine(root, "config");
            string work = Path.Combine(root, "work");
            Directory.CreateDirectory(work);
            string v1 = Path.Combine(appData, "Zallanex Electric", "FennoZa S1 Studio", "1.0.0.0");
            string v2 = Path.Combine(appData, "Zallanex Electric", "FennoZa S1 Studio", "2.0.0.0");
            Directory.CreateDirectory(v1);
            File.WriteAllText(Path.Combine(v1, "studio_op.xml"), "<panels />");
            File.WriteAllText(Path.Combine(v1, "user.config"),
                "<configuration><userSettings><Studio.Settings.Properties.Settings>" +
                "<setting name=\"SafeRepositoryEnabled\" serializeAs=\"String\"><value>True</value></setting>" +
                "<setting name=\"PromptMigrateAppPreferences\" serializeAs=\"String\"><value>False</value></setting>" +
                "</Studio.Settings.Properties.Settings><Studio.Properties.Settings /></userSettings></configuration>");
            Dictionary<string, string> environment = new Dictionary<string, string> { { "XDG_CONFIG_HOME", appData } };
            string[] from = { "-WorkDir=" + work, "-AssemblyVersion=1.0.0.0", "-FileVersion=1.0.0.7", "-Publisher=Zallanex Electric" };
            string output;

            Assert.Equal(0, Tool.Run(Exe, Args("-Action=BACKUP", from), out output, environment));
            Assert.Equal(0, Tool.Run(Exe, Args("-Action=DELETE", from), out output, environment));
            Assert.False(Directory.Exists(v1));
            Assert.Equal(0, Tool.Run(Exe, Args("-Action=RESTORE", from, "-AssemblyVersionTo=2.0.0.0", "-FileVersionTo=2.0.0.3", "-PublisherTo=Zallanex Electric"), out output, environment));

            Assert.Equal("<panels />", File.ReadAllText(Path.Combine(v2, "studio_op.xml")));
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(v2, "user.config"));
            Assert.Equal("False", doc.SelectSingleNode("//setting[@name='SafeRepositoryEnabled']/value").InnerText);
            Assert.Equal("True", doc.SelectSingleNode("//setting[@name='PromptMigrateAppPreferences']/value").InnerText);
            Assert.Null(doc.SelectSingleNode("//Studio.Properties.Settings"));
            Assert.Contains("Restore operation finished.", File.ReadAllText(Path.Combine(work, "PreferencesUpdater.log")));
        }

        [Fact]
        public void ABackupWithoutPreferencesFailsAndMissingParametersShowHelp()
        {
            string root = Tool.NewFolder();
            Dictionary<string, string> environment = new Dictionary<string, string> { { "XDG_CONFIG_HOME", Path.Combine(root, "config") } };
            string output;

            Assert.Equal(Tool.Code(-3), Tool.Run(Exe, new[] { "-Action=BACKUP", "-WorkDir=" + root, "-AssemblyVersion=3.2.0.0", "-FileVersion=3.2.0.1", "-Publisher=Zallanex Electric" }, out output, environment));
            Assert.Contains("Source dir doesn't exist.", output);
            Assert.Equal(0, Tool.Run(Exe, new[] { "-Action=RESTORE", "-WorkDir=" + root, "-AssemblyVersion=3.2.0.0", "-FileVersion=3.2.0.1", "-Publisher=Zallanex Electric" }, out output, environment));
            Assert.Contains("AssemblyVersionTo parameter is missing.", output);
            Assert.Contains("Usage:", output);
        }

        [Fact]
        public void ABackupWithoutItsConfigurationFileFails()
        {
            string root = Tool.NewFolder();
            File.Copy(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, Exe), Path.Combine(root, Exe));
            string output;

            Assert.Equal(Tool.Code(-3), Tool.Run(Path.Combine(root, Exe), new[] { "-Action=BACKUP", "-WorkDir=" + root, "-AssemblyVersion=3.2.0.0", "-FileVersion=3.2.0.1", "-Publisher=Zallanex Electric" }, out output));
            Assert.Contains("Unable to load configuration file.", output);
        }

        private static string[] Args(string action, string[] from, params string[] more)
        {
            List<string> args = new List<string> { action };
            args.AddRange(from);
            args.AddRange(more);
            return args.ToArray();
        }
    }
}
