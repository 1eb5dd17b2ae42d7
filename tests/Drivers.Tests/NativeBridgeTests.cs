using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;
using Studio.Data.Driver;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Interface;
using Xunit;

namespace Drivers.Tests
{
    /// <summary>
    /// The install folders of the IEC 103 and Modbus data models and the log folder, as the installer
    /// registers them, pointing at a folder of the test for as long as its class runs (the drivers
    /// start once in a process and keep the folders they start with).
    /// </summary>
    public class NativeBridgeFixture : IDisposable
    {
        private const string StudioKey = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio\";
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "NativeBridgeTests-" + Guid.NewGuid().ToString("N"));

        public NativeBridgeFixture()
        {
            string dataModels = Path.Combine(Dir, "S&R-103", "DMOD");
            Directory.CreateDirectory(dataModels);
            Directory.CreateDirectory(Path.Combine(Dir, "log"));
            // A data model and a settings file of a P139, written with 103's own file code.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "gpx13912.656"), Path.Combine(dataModels, "gpx13912.656"));
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "relay.x3v"), Path.Combine(Dir, "relay.x3v"));
            SetValue(Registry.LocalMachine, StudioKey + "IEC103 Data Models", "InstallDir", Dir);
            SetValue(Registry.CurrentUser, StudioKey + @"PSL Editor (Px30)\Directories", "LogDir", Path.Combine(Dir, "log"));
            SetValue(Registry.LocalMachine, StudioKey + "Modbus Data Models", "InstallDir", Dir);
        }

        public void Dispose()
        {
            SetValue(Registry.LocalMachine, StudioKey + "IEC103 Data Models", "InstallDir", null);
            SetValue(Registry.CurrentUser, StudioKey + @"PSL Editor (Px30)\Directories", "LogDir", null);
            SetValue(Registry.LocalMachine, StudioKey + "Modbus Data Models", "InstallDir", null);
            Directory.Delete(Dir, true);
        }

        private static void SetValue(RegistryKey root, string keyName, string valueName, string value)
        {
            using (RegistryKey key = root.CreateSubKey(keyName))
            {
                if (value != null)
                    key.SetValue(valueName, value);
                else
                    key.DeleteValue(valueName, false);
            }
        }
    }

    /// <summary>
    /// The IEC 103, extended-platform and Modbus drivers on the stand-ins of their native libraries
    /// (stubs/studio.iec103bridge, studio.iec103btc, DLLP30CALVITECPrepDwnldFiles, Studio.ModbusBridge,
    /// SUPERCOM), loaded and started as the data facade's DriverCollection does. No relay is attached.
    /// </summary>
    public class NativeBridgeTests : IClassFixture<NativeBridgeFixture>
    {
        private readonly string mDir;

        public NativeBridgeTests(NativeBridgeFixture fixture)
        {
            mDir = fixture.Dir;
        }

        private static IDriverManager StartDriver(string assemblyName)
        {
            Assembly assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, assemblyName + ".dll"));
            Type moduleType = assembly.GetTypes().First(t => t.Name == "DriverModule");
            IDriverManager manager = ((IDriverModule)Activator.CreateInstance(moduleType)).GetManager();
            manager.Initialize(IntPtr.Zero);
            // The program sets the drivers' language once they are initialized.
            manager.UILanguage = "en-GB";
            return manager;
        }

        private static string[] Errors(IDriverManager manager)
        {
            AErrorListWrapper errors = manager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.Download);
            errors.FillErrorList();
            return errors.Errors.Cast<string>().ToArray();
        }

        private static DataDevicePort Port(int protocol, string type, string model)
        {
            var device = new DataDevice(1, protocol, "Relay", "", type, model, "1", "", "", "", "", "", "", "", null);
            return new DataDevicePort(2, protocol, true, device);
        }

        /// <summary>
        /// The driver starts its bridges and offers its features; a connection test over Ethernet
        /// passes the ping of this machine and ends where the bridge finds no relay, which the
        /// driver's error list reports.
        /// </summary>
        [Fact]
        public void Iec103TestConnectionEndsWhereNoRelayAnswers()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Iec103");
            Assert.Equal(new[] { 1, 7, 5, 8, 2, 10, 18, 19, 16, 17, 15, 20 }, manager.GetSupportedFeatures((int)ProtocolTypeEnum.IEC103));

            var connection = new DataEthernetConnection(Port((int)ProtocolTypeEnum.IEC103, "P139", "656")) { EthernetAddress = "127.0.0.1", EthernetPort = 20000, UseFixedIncomingPort = true };
            var proxy = (IConnectionProxy)manager.ProxyFactories.First(f => f.GetType().Name == "Iec103EthernetConnectionProxyFactory").Create(connection);
            manager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.Download).InitErrorList();

            Assert.False(proxy.Open());
            Assert.Equal(new[] { "Open connection: no device answers on the Ethernet address 127.0.0.1:20000." }, Errors(manager));
        }

        /// <summary>
        /// A settings file opens on 103's file code (the bridge holds it as its shadow); the tools
        /// that work through the bridge (print file, ICD export, conversion) end in the driver's
        /// failure codes with the bridge's reason, while the subset copy is computed by 103.
        /// </summary>
        [Fact]
        public void Iec103SettingsFileToolsReportWhatTheBridgeCannotRead()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Iec103");
            DataDevice device = (DataDevice)Port((int)ProtocolTypeEnum.IEC103, "P139", "656").Parent;
            string settings = Path.Combine(mDir, "relay.x3v");
            Assert.Equal(Path.Combine(mDir, "S&R-103", "DMOD", "gpx13912.656"), manager.GetDataModelFullName(device).Replace('\\', '/'));

            var file = (AIec103FileByDotNet)manager.GetFileWrapper(settings, device, FileFolderEnum.Setting, true);
            Assert.Equal(0, file.Read());
            manager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.Download).InitErrorList();

            Assert.Equal(3, file.SaveInPrintFile(new Studio.Data.Driver.File.ASettingElement[0], Path.Combine(mDir, "relay.txt"), ""));
            Assert.False(File.Exists(Path.Combine(mDir, "relay.txt")));
            Assert.Equal(AIec103File.Error.OperationFailed, file.ExportToICDFile(Path.Combine(mDir, "template.icd"), false));
            Assert.Equal(-3, AIec103File.ConvertSettingsFile(settings, Path.Combine(mDir, "converted.x3v"), Path.Combine(mDir, "S&R-103", "DMOD", "gpx13912.656")));
            Assert.Equal(new[] { "Print file", "Export ICD", "Convert settings file" }.Select(call => call + ": the file '" + settings + "' can't be read."), Errors(manager));

            Assert.Empty(file.GetSubsetsList());
            Assert.True(file.CopySubset(1, 2));
        }

        /// <summary>
        /// An MCL file holding a data group the import has no case for (group 7) is read to its
        /// file footer: the import ends.
        /// </summary>
        [Fact]
        public void Iec103MclImportEndsOverAGroupItDoesNotKnow()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Iec103");
            DataDevice device = (DataDevice)Port((int)ProtocolTypeEnum.IEC103, "P139", "656").Parent;
            var file = (AIec103FileByDotNet)manager.GetFileWrapper(Path.Combine(mDir, "relay.x3v"), device, FileFolderEnum.Setting, true);
            Assert.Equal(0, file.Read());
            string mcl = Path.Combine(mDir, "relay.mcl");
            // header "MCL" and voltage, group 7 with one record (type 1, length 2), group footer, file footer
            File.WriteAllBytes(mcl, new byte[] { 0x4D, 0x43, 0x4C, 0, 0, 0xFE, 7, 1, 2, 0, 0x61, 0x62, 0xFD, 0xFF });

            var import = System.Threading.Tasks.Task.Run(() => file.ImportFromMCLFile(mcl));
            Assert.True(import.Wait(30000));
            Assert.Equal(AIec103File.Error.OK, import.Result);
        }

        /// <summary>
        /// The extended platform starts its serial link (the SuperCom licence is refused, the COM
        /// port is not there); BTC and HEX files the preparation libraries can't read are not
        /// converted and their messages say so.
        /// </summary>
        [Fact]
        public void ExtendedPlatformConversionAndSerialLinkReportTheirFailures()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Iec103.ExtendedPlatform");
            Assert.True(Iec103ExtPlatform.IsInitialized());
            Iec103ExtPlatform.ClearMsgList();
            Assert.Equal(-1054, Iec103ExtPlatform.SetComPort("COM1"));
            Assert.Equal("The COM port is not available.", Iec103ExtPlatform.GetFirstMsgItem());

            string btc = Path.Combine(mDir, "settings.btc");
            File.WriteAllText(btc, "BTC");
            using (var converter = new Iec103ExtPlatformBTCFileConverterBtcToBin())
            {
                string destination = null;
                Assert.Equal(ConversionStatus.Convert, converter.Convert(btc, ref destination));
                Assert.Equal(Path.ChangeExtension(btc, ".bin"), destination);
                Assert.Equal(new[] { converter.ConversionMessage + " 1" }, converter.GetConversionMessagesList());
            }

            string hex = Path.Combine(mDir, "firmware.hex");
            File.WriteAllText(hex, ":00000001FF\n");
            using (var converter = new Iec103ExtPlatformBTCFileConverterHexToBin())
            {
                string destination = null;
                Assert.Equal(ConversionStatus.Success, converter.InitializeConversion());
                Assert.Equal(ConversionStatus.Convert, converter.Convert(hex, ref destination));
                Assert.Equal(string.Empty, destination);
                Assert.Equal(new[] { "The file '" + hex + "' can't be read." }, Iec103ExtPlatform.GetConversionMessagesListRaw());
            }
        }

        /// <summary>
        /// An SFTP link the proxy had open and that dropped (the platform no longer reports it
        /// established) counts as closed once Close is called, so the next Open connects again.
        /// </summary>
        [Fact]
        public void ExtendedPlatformSftpLinkThatDroppedIsClosed()
        {
            StartDriver("Studio.Data.Driver.Iec103.ExtendedPlatform");
            var proxy = new OpenedSftpProxy();
            Assert.NotEqual(2, Iec103ExtPlatform.SFTPGetConnectionState());

            Assert.True(proxy.Close());
            Assert.False(proxy.IsConnectionOpened);
        }

        /// <summary>
        /// A proxy whose Open found the link established.
        /// </summary>
        private class OpenedSftpProxy : Iec103ExtPlatformSFTPConnectionProxy
        {
            public OpenedSftpProxy() : base(new DataSFTPExtPlatformConnection(null))
            {
                mIsConnectionOpened = true;
            }
        }

        /// <summary>
        /// The Modbus driver starts its bridge and offers its features; its serial link loads the
        /// communication libraries, then finds no device; a settings file, in a format of the
        /// bridge, can't be opened.
        /// </summary>
        [Fact]
        public void ModbusConnectionAndSettingsFileEndWhereTheBridgeFails()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Modbus");
            Assert.Equal(4, manager.GetSupportedFeatures((int)ProtocolTypeEnum.Modbus).Length);

            DataDevicePort port = Port((int)ProtocolTypeEnum.Modbus, "P12x", "P123");
            var connection = new DataSerialConnection(port) { Port = "COM1" };
            var proxy = (IConnectionProxy)manager.ProxyFactories.First(f => f.GetType().Name == "ModbusSerialConnectionProxyFactory").Create(connection);
            Assert.False(proxy.Open());

            string settings = Path.Combine(mDir, "relay.set");
            File.WriteAllText(settings, "settings");
            var file = (Studio.Data.Driver.File.AFileIO)manager.GetFileWrapper(settings, (DataDevice)port.Parent, FileFolderEnum.Setting, true);
            Assert.NotEqual(0, file.Read());
        }

        /// <summary>
        /// A Modbus relay's disturbance-record folder has the type of the disturbance folder the program
        /// shows (DR); the started driver offers that feature, serves the folder and gives its record file.
        /// </summary>
        [Fact]
        public void ModbusDisturbanceFolderIsTheOneTheDriverServes()
        {
            IDriverManager manager = StartDriver("Studio.Data.Driver.Modbus");
            DataDevicePort port = Port((int)ProtocolTypeEnum.Modbus, "P12x", "P123");
            DataFileFolder folder = manager.PrepareDevicePortFolders(port).Single(f => f.FolderTypeId == (int)FileFolderEnum.DR);

            Assert.Contains(folder.FolderTypeId, manager.GetSupportedFeatures((int)ProtocolTypeEnum.Modbus));
            Assert.True(manager.IsFeatureSupported(folder, true, true));
            Assert.IsType<Studio.Data.Driver.File.Modbus.AModbusDRFile>(manager.GetFileWrapper(Path.Combine(mDir, "record.cfg"), (DataDevice)port.Parent, (FileFolderEnum)folder.FolderTypeId, false));
        }
    }
}
