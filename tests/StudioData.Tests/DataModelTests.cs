using System.Collections.Generic;
using System.Linq;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Exceptions;
using Xunit;

namespace StudioData.Tests
{
    public class DataModelTests
    {
        /// <summary>Records the kind and name of every element it visits, walking down the tree.</summary>
        private class WalkingVisitor : IVisitor
        {
            public readonly List<string> Visited = new List<string>();

            private void Walk(string kind, IElement element)
            {
                Visited.Add(kind + ":" + element.Name);
                foreach (IElement child in element.Elements)
                    child.Accept(this);
            }

            public void VisitContainer(DataContainer element) { Walk("Container", element); }
            public void VisitStorage(DataStorage element) { Walk("Storage", element); }
            public void VisitSubStation(DataSubStation element) { Walk("SubStation", element); }
            public void VisitVoltageLevel(DataVoltageLevel element) { Walk("VoltageLevel", element); }
            public void VisitBay(DataBay element) { Walk("Bay", element); }
            public void VisitDevice(DataDevice element) { Walk("Device", element); }
            public void VisitDevicePort(DataDevicePort element) { Walk("Port", element); }
            public void VisitFileFolder(DataFileFolder element) { Walk("Folder", element); }
            public void VisitFile(DataFile element) { Walk("File", element); }
            public void VisitSerialConnection(DataSerialConnection element) { Walk("Serial", element); }
            public void VisitModemConnection(DataModemConnection element) { Walk("Modem", element); }
            public void VisitEthernetConnection(DataEthernetConnection element) { Walk("Ethernet", element); }
            public void VisitParallelConnection(DataParallelConnection element) { Walk("Parallel", element); }
            public void VisitConnectionFolder(DataConnectionFolder element) { Walk("Connections", element); }
            public void VisitACUser(ACUser element) { Walk("User", element); }
            public void VisitACDefaultLevel(ACDefaultLevel element) { Walk("Level", element); }
        }

        internal static DataStorage BuildSystem()
        {
            var storage = new DataStorage("Plant", "", "/tmp/Plant.mdb", null);
            var subStation = new DataSubStation(1, "North", storage);
            storage.Elements.Add(subStation);
            var voltageLevel = new DataVoltageLevel(2, "110kV", subStation);
            subStation.Elements.Add(voltageLevel);
            var bay = new DataBay(3, "Feeder1", voltageLevel);
            voltageLevel.Elements.Add(bay);
            var device = new DataDevice(10, (int)ProtocolTypeEnum.IEC103, "Relay1", "", "P139", "9011", "P1399011", "", "", "", "", "", "", "", bay);
            bay.Elements.Add(device);
            var port = new DataDevicePort(4, (int)ProtocolTypeEnum.IEC103, true, device);
            device.Elements.Add(port);
            var connections = new DataConnectionFolder(port) { Name = "Connections" };
            port.Elements.Add(connections);
            connections.Elements.Add(new DataEthernetConnection(5, "Lan", "", connections));
            var settings = new DataFileFolder(6, (int)FileFolderEnum.Settings, "Settings", "Settings", "", "*.k3v", port);
            port.Elements.Add(settings);
            settings.Elements.Add(new DataFile(7, "Group1.k3v", "", settings));
            storage.Elements.Add(new DataFileFolder(8, (int)FileFolderEnum.UserDataFolder, "UserData", "UserData", "", "", storage));
            return storage;
        }

        [Fact]
        public void SystemTreeIsWalkedByAVisitor()
        {
            var visitor = new WalkingVisitor();
            BuildSystem().Accept(visitor);

            Assert.Equal(new[]
            {
                "Storage:Plant", "SubStation:North", "VoltageLevel:110kV", "Bay:Feeder1", "Device:Relay1",
                "Port:3", "Connections:Connections", "Ethernet:Lan", "Folder:Settings", "File:Group1.k3v", "Folder:UserData"
            }, visitor.Visited);
        }

        [Fact]
        public void CollectionsRefuseElementsTheirLevelDoesNotHold()
        {
            DataStorage storage = BuildSystem();

            // A bay belongs under a voltage level, and a storage holds one user data folder only.
            Assert.Throws<IncompatibleElementException>(() => storage.Elements.Add(new DataBay(9, "Loose", storage)));
            Assert.Throws<IncompatibleElementException>(() => storage.Elements.Add(
                new DataFileFolder(10, (int)FileFolderEnum.UserDataFolder, "More", "More", "", "", storage)));
        }

        [Fact]
        public void FilesAndLinksOfDevicesWhoseModelIdHasNoDigitGoToDevicesOfTheSameModelId()
        {
            DataDevicePort Port(string modelId)
            {
                var device = new DataDevice(-1, (int)ProtocolTypeEnum.Modbus, "Relay", "", "", "", modelId, "", "", "", "", "", "", "", null);
                var port = new DataDevicePort(-1, (int)ProtocolTypeEnum.Modbus, true, device);
                device.Elements.Add(port);
                port.Elements.Add(new DataConnectionFolder(port));
                port.Elements.Add(new DataFileFolder(-1, (int)FileFolderEnum.Settings, "Settings", "Settings", "", "*.*", port));
                return port;
            }
            DataFileFolder Files(DataDevicePort port) => port.Elements.OfType<DataFileFolder>().Single();
            DataConnectionFolder Links(DataDevicePort port) => port.Elements.OfType<DataConnectionFolder>().Single();

            DataDevicePort from = Port("Sepam"), same = Port("Sepam"), other = Port("Easergy");
            var file = new DataFile(-1, "relay.set", "", Files(from));
            var link = new DataSerialConnection(-1, "COM", "", Links(from));

            Assert.True(Files(same).Elements.IsCompatible(file));
            Assert.True(Links(same).Elements.IsCompatible(link));
            Assert.False(Files(other).Elements.IsCompatible(file));
            Assert.False(Links(other).Elements.IsCompatible(link));
        }

        [Fact]
        public void ModelIdThatEqualsTheModelFollowsANewModel()
        {
            var device = new DataDevice(-1, (int)ProtocolTypeEnum.Courier, "Relay", "", "P14", "P141", "P141", "", "", "", "", "", "", "", null);

            device.Model = "P142";

            Assert.Equal("P142", device.ModelId);
        }

        [Theory]
        [InlineData("model.001", DataFileType.DataModelFile)]
        [InlineData("Logic.BTC", DataFileType.BtcFile)]
        [InlineData("relay.k3v", DataFileType.SettingFile)]
        [InlineData("relay.x4v", DataFileType.SettingFile)]
        [InlineData("events.log", DataFileType.LogFile)]
        [InlineData("notes.doc", DataFileType.NotSet)]
        public void FileTypeComesFromTheExtension(string name, DataFileType expected)
        {
            Assert.Equal(expected, DataFileUtilities.ObtainDataFileTypeFromName(name));
            Assert.Equal(expected, new DataFile(name, null).DataFileType);
        }
    }
}
