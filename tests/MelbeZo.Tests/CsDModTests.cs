using System;
using System.Collections.Generic;
using System.IO;
using CsDMod;
using Xunit;

namespace MelbeZo.Tests
{
    /// <summary>
    /// reading data-model files as other writers lay them out: longer records, a checksum with
    /// its 16-bit halves swapped
    /// </summary>
    public class CsDModTests : IDisposable
    {
        private readonly string m_strDir = Path.Combine(Path.GetTempPath(), "csdmodtest_" + Guid.NewGuid().ToString("N"));

        public CsDModTests()
        {
            Directory.CreateDirectory(m_strDir);
        }

        public void Dispose()
        {
            try { Directory.Delete(m_strDir, true); } catch { }
        }

        private static void assertTestModel(string strFile)
        {
            dataModel dmod = new dataModel();
            Assert.Equal(0, dmod.readDMod(strFile, 1));
            Assert.Equal(3, dmod.getAnzMP());
            Assert.Equal("Pickup", dmod.getDescrText(1, 0).Trim());
            Assert.Equal("Einschalten", dmod.getAuswahlTabText(1, 1).Trim());
            Assert.Equal(200, dmod.getValue(1));
        }

        [Fact]
        public void ReadsRecordsLongerThanItsOwnAndSkipsTheirRest()
        {
            byte[] bytes = File.ReadAllBytes(DModFileBuilder.Write(m_strDir, "gpx63002.660"));
            // the three comment lines, then the tables (1-byte id, 2-byte count, 2-byte length):
            // each record gets 6 more bytes, as a later revision may write them
            int pos = 0;
            for (int i = 0; i < 3; i++)
                pos += 1 + bytes[pos];
            List<byte> longer = new List<byte>(new ArraySegment<byte>(bytes, 0, pos));
            while (pos < bytes.Length - 4)
            {
                int count = BitConverter.ToUInt16(bytes, pos + 1);
                int len = BitConverter.ToUInt16(bytes, pos + 3);
                longer.Add(bytes[pos]);
                longer.AddRange(BitConverter.GetBytes((ushort)count));
                longer.AddRange(BitConverter.GetBytes((ushort)(len + 6)));
                pos += 5;
                for (int r = 0; r < count; r++, pos += len)
                {
                    longer.AddRange(new ArraySegment<byte>(bytes, pos, len));
                    longer.AddRange(new byte[6]);
                }
            }
            string strLonger = Path.Combine(m_strDir, "gpx63102.660");
            File.WriteAllBytes(strLonger, longer.ToArray());
            Assert.Equal(0, new CBinFile(strLonger).addChecksum());

            assertTestModel(strLonger);
        }

        [Fact]
        public void AcceptsAChecksumWrittenWithItsHalvesSwapped()
        {
            string strFile = DModFileBuilder.Write(m_strDir, "gpx63002.660");
            byte[] bytes = File.ReadAllBytes(strFile);
            Array.Resize(ref bytes, bytes.Length - 4);
            string strSwapped = Path.Combine(m_strDir, "gpx63102.660");
            File.WriteAllBytes(strSwapped, bytes);
            Assert.Equal(0, new CBinFile(strSwapped).addChecksum(true));

            assertTestModel(strSwapped);
        }

        [Fact]
        public void ReadsTheDeviceInfoOfAnEmptyHeader()
        {
            dataModel.TFileHeader header = new dataModel.TFileHeader();
            header.setDeviceInfo("Daten-Rev:");

            Assert.Equal("Daten-Rev:", header.getDeviceInfo());
            header.clear();
            Assert.Equal("", header.getDeviceInfo());
        }

        [Fact]
        public void ReadsALetteredVersionFieldAsItsNumberDotZeroZero()
        {
            dataModel.TFileHeader header = new dataModel.TFileHeader();
            header.setDeviceInfo("Daten-Rev:  V640    Klasse:   0001 0002");

            Assert.Equal("Daten-Rev:  640.00  Klasse:   0001 0002", header.getDeviceInfo());
        }

        [Fact]
        public void LeavesALetteredVersionFieldWithoutASixAsItIs()
        {
            dataModel.TFileHeader header = new dataModel.TFileHeader();
            header.setDeviceInfo("Daten-Rev:  V1A   Klasse:   0001 0002");

            Assert.Equal("Daten-Rev:  V1A   Klasse:   0001 0002", header.getDeviceInfo());
            header.setDeviceInfo("Daten-Rev:  V1    Klasse:   0001 0002");
            Assert.Equal("Daten-Rev:  V1    Klasse:   0001 0002", header.getDeviceInfo());
        }
    }
}
