using System;
using System.IO;
using System.Linq;
using Jet.OleDb;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Events;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Xunit;

namespace DataLibrary.Tests
{
    /// <summary>
    /// A system's database made from the template beside the program (Database/3.0.mdb), opened
    /// through the Jet stand-in as the container opens it.
    /// </summary>
    public class SystemDatabaseTests : IDisposable
    {
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), "SystemDatabaseTests-" + Guid.NewGuid().ToString("N"));
        private readonly ContainerFacade mFacade = new ContainerFacade { AppVersion = "5.1.0.0" };

        public SystemDatabaseTests()
        {
            Directory.CreateDirectory(mFolder);
        }

        public void Dispose()
        {
            mFacade.Clear();
            Directory.Delete(mFolder, true);
        }

        private static T Child<T>(IElement parent, string name = null) where T : IElement
        {
            return parent.Elements.OfType<T>().Single(e => name == null || e.Name == name);
        }

        [Fact]
        public void ANewSystemKeepsItsTreeAcrossUnloadAndLoad()
        {
            DataStorage storage = mFacade.CreateStorage("Site", "North grid", Path.Combine(mFolder, "Site.s1s"), "*_*_*");
            mFacade.LoadStorage(storage);

            var station = new DataSubStation(-1, "North", "110 kV yard", null);
            var level = new DataVoltageLevel(-1, "110kV", station);
            station.Elements.Add(level);
            var bay = new DataBay(-1, "Feeder1", level);
            level.Elements.Add(bay);
            var device = new DataDevice(-1, 1, "Relay1", "feeder relay", "P141", "P141311A1M0360J", "P141311A1", "A", "English", "", "4711", "", "", "", bay);
            bay.Elements.Add(device);
            var port = new DataDevicePort(-1, 1, true, device);
            device.Elements.Add(port);
            var settings = new DataFileFolder(-1, (int)FileFolderEnum.Settings, string.Empty, string.Empty, string.Empty, "*.set", port);
            port.Elements.Add(settings);
            settings.Elements.Add(new DataFile(-1, "Group1.set", "first group", settings) { OriginalName = "G1.set" });
            var connections = new DataConnectionFolder(port);
            port.Elements.Add(connections);
            connections.Elements.Add(new DataSerialConnection(-1, "COM", "front port", connections) { Port = "COM1", BaudRate = 19200, Parity = 2 });
            connections.Elements.Add(new DataEthernetConnection(-1, "LAN", "station bus", connections) { EthernetAddress = "127.0.0.1", EthernetPort = 2404 });
            connections.Elements.Add(new DataModemConnection(-1, "Dial", "modem", connections) { PhoneNumber = "5550100" });
            connections.Elements.Add(new DataParallelConnection(-1, "LPT", "printer port", connections) { Timeout = 30 });
            mFacade.Insert(station, storage);
            mFacade.Insert(new DataFileFolder(-1, (int)FileFolderEnum.UserDataFolder, "Docs", "Docs", "drawings", "*.*", null), storage);
            mFacade.Insert(new ACUser(-1, "Ann", "engineer", null) { Login = "ann", ACLevel = 3 }, storage);

            // An update and a delete reach the database too.
            DataEthernetConnection lan = Child<DataEthernetConnection>(connections);
            DataEthernetConnection shadow = (DataEthernetConnection)lan.Clone();
            lan.EthernetAddress = "127.0.0.2";
            mFacade.Update(shadow, lan);
            mFacade.Delete(Child<DataModemConnection>(connections));

            mFacade.UnloadStorage(storage);
            Assert.Empty(storage.Elements);
            mFacade.LoadStorage(storage);

            Assert.Equal("North grid", storage.Description);
            Assert.Equal("3.0", storage.MinAppVersion);
            DataSubStation north = Child<DataSubStation>(storage, "North");
            Assert.Equal("110 kV yard", north.Description);
            DataDevice relay = Child<DataDevice>(Child<DataBay>(Child<DataVoltageLevel>(north, "110kV"), "Feeder1"), "Relay1");
            Assert.Equal(new[] { "P141", "P141311A1M0360J", "4711" }, new[] { relay.Type, relay.Model, relay.Serial });
            DataDevicePort relayPort = Child<DataDevicePort>(relay);
            Assert.True(relayPort.IsDefault);
            // A driver's folder takes its type's name from the template's folder types.
            DataFileFolder folder = Child<DataFileFolder>(relayPort, "Settings");
            Assert.Equal("G1.set", Child<DataFile>(folder, "Group1.set").OriginalName);
            DataConnectionFolder links = Child<DataConnectionFolder>(relayPort);
            Assert.Equal(new[] { "COM", "LAN", "LPT" }, links.Elements.Select(e => e.Name));
            DataSerialConnection com = Child<DataSerialConnection>(links);
            Assert.Equal(new object[] { "COM1", 19200, 2 }, new object[] { com.Port, com.BaudRate, com.Parity });
            Assert.Equal("127.0.0.2", Child<DataEthernetConnection>(links).EthernetAddress);
            Assert.Equal(30, Child<DataParallelConnection>(links).Timeout);
            Assert.Equal("drawings", Child<DataFileFolder>(storage, "Docs").Description);
            Assert.Equal("ann", storage.ACUsers.Cast<ACUser>().Single().Login);
            Assert.True(Directory.Exists(Path.Combine(mFolder, "Site_s1s", "North")));
        }

        [Fact]
        public void AProtectedSystemOpensOnlyWithItsPasswordAndOnlyOnceAtATime()
        {
            DataStorage storage = mFacade.CreateStorage("Site", "", Path.Combine(mFolder, "Site.s1s"), "*_*_*");
            using (var connection = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + storage.Path + ";Jet OLEDB:Database Password=*_*_*"))
            {
                connection.Open();
                new OleDbCommand("UPDATE MSysDatabase SET Password = 'Secret7'", connection).ExecuteNonQuery();
            }
            var asked = new[] { "wrong", "Secret7" };
            int count = 0;
            mFacade.PasswordNeeded += (s, e) => e.Password = asked[count++];

            mFacade.LoadStorage(storage);

            Assert.Equal(2, count);
            Assert.True(storage.IsLoaded);
            // The open system is the container's alone.
            var other = new ContainerFacade { AppVersion = "5.1.0.0" };
            DataStorage again = other.AttachStorage("Site", "", storage.Path, "Secret7");
            OleDbException inUse = Assert.IsType<OleDbException>(Assert.Throws<DatabaseErrorException>(() => other.LoadStorage(again)).InnerException);
            Assert.Equal("3045", inUse.Errors[0].SQLState);

            mFacade.UnloadStorage(storage);
            var refused = new ContainerFacade { AppVersion = "5.1.0.0" };
            refused.PasswordNeeded += (s, e) => e.Canceled = true;
            OleDbException wrong = Assert.IsType<OleDbException>(Assert.Throws<DatabaseErrorException>(() => refused.LoadStorage(refused.AttachStorage("Site", "", storage.Path, "*_*_*"))).InnerException);
            Assert.Equal("3031", wrong.Errors[0].SQLState);
        }
    }
}
