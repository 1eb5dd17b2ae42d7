using System;
using System.IO;
using System.Xml.Serialization;
using Microsoft.Win32;
using ZenleZa.Data;
using Xunit;

namespace ZenleZa.Tests
{
    public class ZenleZaCmdTests
    {
        [Fact]
        public void NoArgumentsShowsTheUsage()
        {
            string output;
            Assert.Equal(0, Cmd.Run(out output));
            Assert.Contains("Usage: ZenleZa.Cmd <config_file> <options>", output);
            Assert.Contains("--extractDisturbances <directory_path>", output);
        }

        /// <summary>
        /// "-e" prints the password encrypted; a configuration holding that text gives the password
        /// back when the relay's authorization is read.
        /// </summary>
        [Fact]
        public void EncryptedPasswordIsDecryptedFromTheConfiguration()
        {
            string output;
            Assert.Equal(0, Cmd.Run(out output, "-e", "Relay#1 pw"));
            string encrypted = output.Substring(output.IndexOf("Encrypted data: ") + 16).Trim();
            Assert.DoesNotContain("Relay", encrypted);

            string config = Cmd.Config(Cmd.NewFolder());
            File.WriteAllText(config, File.ReadAllText(config).Replace("<Password>pw</Password>", "<Password>" + encrypted + "</Password>"));
            using (var reader = File.OpenRead(config))
            {
                var read = (GlobalConfig)new XmlSerializer(typeof(GlobalConfig)).Deserialize(reader);
                Assert.Equal("Relay#1 pw", read.DeviceConfigs[0].Auth.Password);
            }

            Cmd.Run(out output, "--encrypt");
            Assert.Contains("Invalid encryption command line.", output);
        }

        [Fact]
        public void ConfigurationThatBreaksTheSchemaIsRefused()
        {
            string folder = Cmd.NewFolder();
            string output;

            string config = Cmd.Config(folder, extra: "      <Colour>red</Colour>\n");
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extract", Path.Combine(folder, "out.set")));
            Assert.Contains("[Error] The element 'DeviceConfig' has invalid child element 'Colour'.", output);

            config = Cmd.Config(folder);
            File.WriteAllText(config, File.ReadAllText(config).Replace("<Auth><Password>pw</Password><Username>Engineer</Username></Auth>", ""));
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extract", Path.Combine(folder, "out.set")));
            Assert.Contains("[Error] The element 'DeviceConfig' has incomplete content.", output);

            Cmd.Run(out output, Path.Combine(folder, "none.xml"), "--extract", Path.Combine(folder, "out.set"));
            Assert.Contains("none.xml' file not found.", output);
        }

        /// <summary>
        /// Each command reads the configuration, then hands each relay to the transfer manager of its
        /// family, which opens the Ethernet link to the relay. No relay is attached: each link gets
        /// no reply, which the code reports as a port it can't open, and the run goes on to the next
        /// relay; the exit code counts the two errors of each relay.
        /// </summary>
        [Theory]
        [InlineData("--extract", "out.set")]
        [InlineData("--send", "in.set")]
        [InlineData("--extractcell", "[0001]", "[0A02]", "--outcell", "cells.csv", "--continueOnMissingCell")]
        [InlineData("--sendcell_expert", "[0001]=5")]
        [InlineData("--sendCID", "in.cid")]
        [InlineData("--extractActiveMCL", "out.mcl")]
        [InlineData("--switchbanks")]
        [InlineData("--sendPSL", "in.psl", "--group", "1", "--crc", "Full")]
        [InlineData("--extractPSL", "out.psl", "--group", "2")]
        [InlineData("--showDisturbances")]
        [InlineData("--extractDisturbances", "dr", "--comtradeFormat", "2001", "--disturbanceID", "Latest", "2")]
        [InlineData("--extractEvents", "events.csv", "--latest", "10")]
        [InlineData("--extractEvents", "events.csv", "--dateFrom", "01.02.2024", "10:00:00", "--dateTo", "02.02.2024", "10:00:00")]
        public void TransferCommandEndsWithNoReplyFromEachRelay(params string[] command)
        {
            string folder = Cmd.NewFolder();
            foreach (string input in new[] { "in.set", "in.cid", "in.psl" })
                File.WriteAllText(Path.Combine(folder, input), "");
            string[] args = new string[command.Length + 1];
            args[0] = Cmd.Config(folder, relays: 2);
            for (int i = 0; i < command.Length; i++)
                args[i + 1] = command[i].EndsWith(".set") || command[i].Contains(".c") || command[i].EndsWith(".psl") || command[i].EndsWith(".mcl") || command[i] == "dr"
                    ? Path.Combine(folder, command[i]) : command[i];

            string output;
            Assert.Equal(Cmd.Code(-4), RunWithConfigurator(folder, out output, args));
            string log = Cmd.Log(folder);
            Assert.Contains("Opening connection to 'Relay1'...", log);
            Assert.Contains("End of processing 'Relay2'.", log);
            Assert.Equal(2, log.Split(new[] { "[Error] CannotOpenPort" }, StringSplitOptions.None).Length - 1);
            Assert.DoesNotContain("Exception", output);
        }

        [Fact]
        public void TheCommandAfterSendingCellsRunsToo()
        {
            string folder = Cmd.NewFolder();
            string output;
            Assert.Equal(Cmd.Code(-4), RunWithConfigurator(folder, out output, Cmd.Config(folder), "--sendcell_expert", "[0001]=5", "--switchbanks"));
            Assert.Equal(2, Cmd.Log(folder).Split(new[] { "Start of processing 'Relay1'" }, StringSplitOptions.None).Length - 1);
        }

        private const string ConfiguratorKey = @"SOFTWARE\Zallanex Electric\IED Configurator";

        private static int RunWithConfigurator(string folder, out string output, params string[] args)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ConfiguratorKey))
            {
                // The IED Configurator's folders, which the installer sets and the Courier manager reads.
                key.SetValue("Data Path", folder);
                key.SetValue("Data Path Ed-2", folder);
                key.SetValue("Path", Path.Combine(folder, "IEC61850_IED_Configurator.exe"));
                key.Flush();
            }
            try
            {
                return Cmd.Run(out output, args);
            }
            finally
            {
                Registry.LocalMachine.DeleteSubKey(ConfiguratorKey, false);
            }
        }

        [Fact]
        public void RelayOfAnotherFamilyHasNoTransferManager()
        {
            string folder = Cmd.NewFolder();
            string output;
            Assert.NotEqual(0, Cmd.Run(out output, Cmd.Config(folder, "Modbus"), "--extract", Path.Combine(folder, "out.set")));
            Assert.Contains("Start of processing 'Relay1'...", Cmd.Log(folder));
            Assert.Contains("ResolutionFailedException", output);
            Assert.DoesNotContain("ZenleZa.Helper.dll", output);
        }

        [Fact]
        public void IncompleteCommandIsRefusedBeforeAnyRelay()
        {
            string folder = Cmd.NewFolder();
            string config = Cmd.Config(folder);
            string output;

            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extractcell", "[0001]"));
            Assert.Contains("'--outcell' parameter is missing.", output);
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--sendPSL", Path.Combine(folder, "in.psl"), "--group", "1", "--crc", "Half"));
            Assert.Contains("Invalid crc parameter 'Half'.", output);
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extractPSL", Path.Combine(folder, "out.psl"), "--group", "two"));
            Assert.Contains("Group number should be an integer.", output);
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extractEvents", Path.Combine(folder, "e.csv"), "--all"));
            Assert.Contains("'--latest' or '--dateFrom' parameter expected.", output);
            Assert.Equal(Cmd.Code(-1), Cmd.Run(out output, config, "--extractsettings"));
            Assert.Contains("Unrecognized command '--extractsettings'.", output);
            Assert.DoesNotContain("Start of processing", Cmd.Log(folder));
        }
    }
}
