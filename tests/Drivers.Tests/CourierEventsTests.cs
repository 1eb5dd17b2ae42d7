using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Studio.Data.Driver.Courier;
using Xunit;

namespace Drivers.Tests
{
    /// <summary>
    /// Courier events written to CSV and XML by the driver's exporters, from events the test
    /// makes.
    /// </summary>
    public class CourierEventsTests : IDisposable
    {
        private readonly string mDir = Path.Combine(Path.GetTempPath(), "courier-events-" + Guid.NewGuid().ToString("N"));

        public CourierEventsTests()
        {
            Directory.CreateDirectory(mDir);
        }

        public void Dispose()
        {
            Directory.Delete(mDir, true);
        }

        private static ACourierEventFile MakeEvents()
        {
            ACourierEventFile file = new ACourierEventFile();
            file.FileName = "device.evt";
            file.EventsCollection.Add(new ACourierEvent
            {
                TimeStamp = "14/12/2026 21:30:00.125", HeaderText = "Trip", PlantReference = "Feeder 7", Model = "P141",
                Address = 1, Column = 0x0B, Row = 0x21, ExtendedID = 5, ExtensionType = 2, Type = "Alarm",
                Details = "Phase A\nPhase B"
            });
            file.EventsCollection.Add(new ACourierEvent
            {
                TimeStamp = "14/12/2026 21:31:00.000", HeaderText = "Close", PlantReference = "Feeder 7", Model = "P141",
                Address = 1, Column = 0x0C, Row = 0x01, Type = "Status", Details = "CB closed"
            });
            return file;
        }

        [Fact]
        public void EventsGoToCsvAndBack()
        {
            ACourierEvents2CSV csv = new ACourierEvents2CSV(MakeEvents()) { FilePath = mDir, FileName = "events.csv" };
            Assert.True(csv.Export());
            Assert.Equal(new[]
            {
                "14/12/2026 21:30:00.125;Trip;Feeder 7;P141;1;11;33;5;2;Alarm;Phase A#Phase B",
                "14/12/2026 21:31:00.000;Close;Feeder 7;P141;1;12;1;0;0;Status;CB closed"
            }, File.ReadAllLines(Path.Combine(mDir, "events.csv")));

            ACourierEventFile read = new ACourierEventFile();
            Assert.True(new ACourierEvents2CSV(read) { FilePath = mDir, FileName = "events.csv" }.Import());
            ACourierEvent first = read.EventsCollection.Cast<ACourierEvent>().First();
            Assert.Equal(2, read.EventsCollection.Count);
            Assert.Equal(new object[] { "Trip", 11, 33, 5, 2, "Alarm", "Phase A\nPhase B" },
                new object[] { first.HeaderText, first.Column, first.Row, first.ExtendedID, first.ExtensionType, first.Type, first.Details });
        }

        [Fact]
        public void TextsWithSemicolonsComeBackFromCsvWhole()
        {
            ACourierEventFile file = MakeEvents();
            ACourierEvent written = file.EventsCollection.Cast<ACourierEvent>().First();
            written.HeaderText = "Trip; stage 2";
            written.Details = "I>1; I>2";
            Assert.True(new ACourierEvents2CSV(file) { FilePath = mDir, FileName = "events.csv" }.Export());

            ACourierEventFile read = new ACourierEventFile();
            Assert.True(new ACourierEvents2CSV(read) { FilePath = mDir, FileName = "events.csv" }.Import());
            ACourierEvent first = read.EventsCollection.Cast<ACourierEvent>().First();
            Assert.Equal(new object[] { "Trip; stage 2", "Feeder 7", "P141", 11, "Alarm", "I>1; I>2" },
                new object[] { first.HeaderText, first.PlantReference, first.Model, first.Column, first.Type, first.Details });
        }

        [Fact]
        public void EventsGoToXml()
        {
            ACourierEvents2XML xml = new ACourierEvents2XML(MakeEvents()) { FilePath = mDir, FileName = "events.xml" };
            Assert.True(xml.Export());

            XDocument document = XDocument.Load(Path.Combine(mDir, "events.xml"));
            XElement[] events = document.Root.Elements("Event").ToArray();
            Assert.Equal("EventsFile", document.Root.Name.LocalName);
            Assert.Equal(2, events.Length);
            Assert.Equal("Feeder 7", System.Xml.XmlConvert.DecodeName(events[0].Element("PlantReference").Value));
            Assert.Equal("11", System.Xml.XmlConvert.DecodeName(events[0].Element("Column").Value));
            Assert.Equal("CB closed", System.Xml.XmlConvert.DecodeName(events[1].Element("Details").Value));
        }
    }
}
