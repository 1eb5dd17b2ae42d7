using System.Collections.Generic;
using System.IO;
using System.Text;
using IEC103DotNetDriver.File.Iec103;
using IEC103DotNetDriver.Module;
using IEC103DotNetDriver.SR;
using Xunit;

namespace StudioData.Tests
{
    public class Iec103FileTests
    {
        private static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            return folder;
        }

        private static byte[] Text(string text, int length)
        {
            var bytes = new byte[length];
            Encoding.GetEncoding(1252).GetBytes(text).CopyTo(bytes, 0);
            return bytes;
        }

        /// <summary>
        /// Writes a data model with the file code's own writer: the three header lines, the tables
        /// (points, selection, configuration, acknowledge and MMI tables empty) and the menu table.
        /// </summary>
        private static char[] C(string text) => (text + "\0").ToCharArray();

        internal static void WriteDataModel(string path, params (string Chapter, string German, string English)[] menus)
        {
            var cb = new CBinFile(path);
            Assert.Equal(0, cb.openFileWrite());
            char[] deviceLine = new char[256];
            char[] fileLine = new char[256];
            cb.makeDeviceComment(C("001"), C(""), C(""), C(""), "12:00:00", "01.02.20",
                C("PX 139"), C(""), C("Melrovex"), C("A"), ref deviceLine);
            cb.makeFileComment(C("A"), C("12:00:00"), C("01.02.20"), C(""), C("49"), ref fileLine);
            cb.writePascalString(C("Variante"));
            cb.writePascalString(deviceLine);
            cb.writePascalString(fileLine);
            foreach (byte table in new byte[] { 10, 20, 30, 80, 120 })
            {
                cb.writeBytes(table, 1);
                cb.writeBytes((ushort)0, 2);
                cb.writeBytes((ushort)0, 2);
            }
            cb.writeBytes((byte)40, 1);
            cb.writeBytes((ushort)menus.Length, 2);
            cb.writeBytes((ushort)97, 2);
            ushort id = 0;
            foreach (var menu in menus)
            {
                var record = new List<byte>();
                record.AddRange(Text(menu.Chapter, 9));
                // Each language holds the short menu text and the menu text, 20 characters each.
                record.AddRange(Text(menu.German.PadRight(20) + menu.German, 41));
                record.AddRange(Text(menu.English.PadRight(20) + menu.English, 41));
                record.AddRange(new byte[] { 0, 0, 0, 0, (byte)id++, 0 });
                cb.writeBytes(record.ToArray(), record.Count);
            }
            cb.closeFile();
            Assert.Equal(0, cb.addChecksum());
        }

        [Fact]
        public void MenuTextOfADataModelIsReadAndWrittenBack()
        {
            string folder = NewFolder();
            string model = Path.Combine(folder, "g13901a1.001");
            WriteDataModel(model, ("", "Geraet", "Device"),
                ("01", "Parameter", "Parameters"), ("02", "Betrieb", "Operation"));

            var file = new Iec103MTEFile { FilePath = folder, FileName = Path.GetFileName(model) };
            Assert.Equal(0, file.Read());
            List<KeyValuePair<string, string>> menus = file.GetMenuTreeTextList();
            Assert.Contains(new KeyValuePair<string, string>("Parameters", "Parameter"), menus);
            Assert.Contains(new KeyValuePair<string, string>("Operation", "Betrieb"), menus);

            file.SetMenuTreeTextData("Parameters", "Einstellungen");
            string copy = Path.Combine(folder, "g13901a1.002");
            Assert.Equal(0, file.WriteAs(copy));

            var written = new Iec103MTEFile { FilePath = folder, FileName = Path.GetFileName(copy) };
            Assert.Equal(0, written.Read());
            Assert.Contains(new KeyValuePair<string, string>("Parameters", "Einstellungen"), written.GetMenuTreeTextList());
            Assert.Contains(new KeyValuePair<string, string>("Operation", "Betrieb"), written.GetMenuTreeTextList());

            // Writing the regional texts leaves the reference texts as they were, the main menu's too.
            var model2 = new P6DMOD();
            Assert.Equal(0, model2.readDMod(copy, 0, false));
            Assert.Equal("Device", NativeMethods.TrimEndNullChar(model2.getMenuText(0, 0)).Trim());
        }

        [Fact]
        public void BinaryParameterFileIsWrittenAndReadBack()
        {
            string path = Path.Combine(NewFolder(), "relay.k3v");
            var writer = new CBinFile(path);
            char[] fileLine = new char[256];
            writer.makeFileComment(C("B"), C("08:30:00"), C("24.12.20"), C("0002"), C("44"), ref fileLine);
            writer.writePascalString(C("P139 settings"));
            writer.writePascalString(fileLine);
            writer.writeBytes(new TDatenart5 { vobX = 0x0A, vobY = 0x02, wert = 500, undef = 0 }, TDatenart5.SizeOf);
            writer.writeBytes(new TDatenart5 { vobX = 0x0A, vobY = 0x03, wert = -20, undef = 1 }, TDatenart5.SizeOf);
            writer.closeFile();
            Assert.Equal(0, writer.addChecksum());

            var reader = new CBinFile(path);
            Assert.Equal(0, reader.checksum());
            char[] name = new char[256];
            char[] line = new char[256];
            reader.readPascalString(ref name);
            reader.readPascalString(ref line);
            char[] rev = new char[16], date = new char[16], extRev = new char[16], country = new char[16], none = null;
            reader.splitFileComment(line, ref rev, ref none, ref date, ref extRev, ref country);
            reader.readBytes(out TDatenart5 first, TDatenart5.SizeOf);
            reader.readBytes(out TDatenart5 second, TDatenart5.SizeOf);
            reader.closeFile();

            Assert.Equal("P139 settings", NativeMethods.TrimEndNullChar(name));
            Assert.Equal("000B", NativeMethods.TrimEndNullChar(rev));
            Assert.Equal("24.12.20", NativeMethods.TrimEndNullChar(date).Trim());
            Assert.Equal("044", NativeMethods.TrimEndNullChar(country));
            Assert.Equal((0x0A, 0x02, 500, 0), (first.vobX, first.vobY, first.wert, first.undef));
            Assert.Equal((0x0A, 0x03, -20, 1), (second.vobX, second.vobY, second.wert, second.undef));

            // A changed byte no longer matches the checksum at the end of the file.
            byte[] bytes = System.IO.File.ReadAllBytes(path);
            bytes[3] ^= 0x01;
            System.IO.File.WriteAllBytes(path, bytes);
            Assert.Equal(-2, new CBinFile(path).checksum());
        }

        [Fact]
        public void FileCommentDateKeepsItsYearWhenTheHeaderIsRebuilt()
        {
            // Saving a parameter file splits its header line and builds it again from the parts.
            var file = new CBinFile();
            char[] line = new char[256], rebuilt = new char[256];
            file.makeFileComment(C("B"), C("08:30:00"), C("24.12.20"), C("0002"), C("44"), ref line);
            char[] time = new char[16], date = new char[16], none = null;
            file.splitFileComment(line, ref none, ref time, ref date, ref none, ref none);
            file.makeFileComment(C("B"), time, date, C("0002"), C("44"), ref rebuilt);

            Assert.Equal(new string(line), new string(rebuilt));
        }

        [Fact]
        public void ValueTextOfAPointWithSpecialNumber806IsItsVersionAndLetter()
        {
            string path = Path.Combine(NewFolder(), "g13901a1.001");
            var cb = new CBinFile(path);
            Assert.Equal(0, cb.openFileWrite());
            char[] deviceLine = new char[256], fileLine = new char[256];
            cb.makeDeviceComment(C("001"), C(""), C(""), C(""), "12:00:00", "01.02.20",
                C("PX 139"), C(""), C("Melrovex"), C("A"), ref deviceLine);
            cb.makeFileComment(C("A"), C("12:00:00"), C("01.02.20"), C(""), C("49"), ref fileLine);
            cb.writePascalString(C("Variante"));
            cb.writePascalString(deviceLine);
            cb.writePascalString(fileLine);
            // One point record, its special number the word at byte 64; the main menu and empty tables.
            var point = new byte[TMPDescrTab.SizeOf];
            System.BitConverter.GetBytes((ushort)806).CopyTo(point, 64);
            cb.writeBytes((byte)10, 1);
            cb.writeBytes((ushort)1, 2);
            cb.writeBytes((ushort)point.Length, 2);
            cb.writeBytes(point, point.Length);
            foreach (byte table in new byte[] { 20, 30, 80, 120 })
            {
                cb.writeBytes(table, 1);
                cb.writeBytes((ushort)0, 2);
                cb.writeBytes((ushort)0, 2);
            }
            cb.writeBytes((byte)40, 1);
            cb.writeBytes((ushort)1, 2);
            cb.writeBytes((ushort)97, 2);
            cb.writeBytes(new byte[97], 97);
            cb.closeFile();
            Assert.Equal(0, cb.addChecksum());

            var model = new P6DMOD();
            Assert.Equal(0, model.readDMod(path, 0, false));
            var wert = new TParamWert { wert = 12 };
            TLogikTab logik = null;
            Assert.Equal("1.C", NativeMethods.TrimEndNullChar(model.getMPWertTextUndef(0, ref wert, ref logik, 0)));
        }
    }
}
