using System;
using System.Linq;
using System.Text;
using Xunit;

namespace Teldiag.Tests
{
    /// <summary>
    /// The IEC 60870-5-103 exchanges of KommProzedurType against a simulated device: the command
    /// telegram built, the device's reply parsed.
    /// </summary>
    public class KommProzedurTests
    {
        private readonly SimulatedDevice device = new SimulatedDevice();

        private readonly KommProzedurType komm;

        public KommProzedurTests()
        {
            komm = new KommProzedurType(512, 10000000, 10000000, 0);
            komm.GeraeteAdresse = SimulatedDevice.Address;
            komm.IKommPtr = device;
        }

        [Fact]
        public unsafe void ResettingTheLinkReadsTheDataModelVersionFromTheDevicesIdentification()
        {
            // The timeouts a user sets (milliseconds of the C runtime's clock).
            KommProzedurType link = new KommProzedurType(512, 2000, 2000, 0);
            link.GeraeteAdresse = SimulatedDevice.Address;
            link.IKommPtr = device;
            byte[] identification = new byte[] { 2 }.Concat(Encoding.ASCII.GetBytes("P433    ")).Concat(new byte[] { 0xB1, 0x01, 0x08, 0x02 }).ToArray();
            device.Answer = cmd => SimulatedDevice.Reply(5, 3, 160, 3, identification);

            int result = link.NormFcb();

            Assert.Equal(115, result);
            Assert.Equal(0x47, device.Commands[0][1]);
            Assert.Equal("520", new string(GeraeteType.DatModVersion));
        }

        [Fact]
        public void ReadingACellSendsTheAddressAndReturnsTheDevicesValue()
        {
            device.Answer = cmd => SimulatedDevice.Reply(0x69, 42, cmd[10], cmd[11], 123, 0);

            int result = komm.AdresseLesen(104, 63, 41);

            Assert.Equal((int)KommProzedurType.NegativeMeldungEnum.GueltigeAntwort, result);
            Assert.Equal(123, komm.GetEmpfTeleAuswertung().Wert);
            byte[] command = device.Commands.Single();
            Assert.Equal(new byte[] { 140, 0x81, 42, SimulatedDevice.Address, 104, 63 }, command.Skip(6).Take(6).ToArray());
        }

        [Theory]
        [InlineData(40, (int)KommProzedurType.NegativeMeldungEnum.GueltigeAntwort)]
        [InlineData(41, TelegrammType.CodeNegativ)]
        public void WritingACellSendsTheValueAndReportsTheDevicesAnswer(byte cause, int expected)
        {
            device.Answer = cmd => SimulatedDevice.Reply(0x69, cause, cmd[10], cmd[11], cmd[12], cmd[13]);

            int result = komm.AdresseSchreiben(104, 43, 2, 41);

            Assert.Equal(expected, result);
            byte[] command = device.Commands.Single();
            Assert.Equal(232, command[6]);
            Assert.Equal(new byte[] { 104, 43, 2, 0 }, command.Skip(10).Take(4).ToArray());
        }

        [Fact]
        public void ReadingATextCellReturnsTheText()
        {
            device.Answer = cmd => SimulatedDevice.Reply(0xAB, 42, cmd[10], cmd[11], new byte[] { 5 }.Concat(Encoding.ASCII.GetBytes("Admin")).ToArray());

            int result = komm.ReadTextParameter(180, 16);

            Assert.True(result >= 0);
            Assert.Equal("Admin", komm.GetEmpfTeleAuswertung().strText);
            Assert.Equal((byte)'A', TelegrammPruefType.Daten[0]);
            Assert.Equal(0, TelegrammPruefType.Daten[5]);
        }

        [Fact]
        public unsafe void AGeneralInterrogationCollectsTheDevicesTelegramsUntilItsEnd()
        {
            // a double point (on) of the VDEW function type, then the end of the interrogation
            device.Answer = cmd => SimulatedDevice.Reply(1, 9, 160, 16, 2, 0, 0, 0, 0, 0);
            device.Following.Enqueue(SimulatedDevice.Reply(8, 10, 255, 0, 0));
            int received = 0;
            byte[] list = new byte[256];

            int result = komm.VdewGaLesen(list, 10, &received);

            Assert.Equal(TelegrammType.CodeGaEnde, result);
            Assert.Equal(2, received);
            // the telegrams are in the caller's list
            Assert.Equal(0x68, list[0]);
            Assert.Equal(new byte[] { 7, 0x81, 9, SimulatedDevice.Address, 255, 0 }, device.Commands.Single().Skip(6).Take(6).ToArray());
        }

        [Fact]
        public void AReplyWithAWrongChecksumEndsTheRead()
        {
            device.Answer = cmd =>
            {
                byte[] reply = SimulatedDevice.Reply(0x69, 42, cmd[10], cmd[11], 1, 0);
                reply[reply.Length - 2]++;
                return reply;
            };

            int result = komm.AdresseLesen(104, 63, 41);

            Assert.Equal(-117, result);
            Assert.Equal(-3, komm.GetEmpfTeleAuswertung().ResultCode);
        }

        [Fact]
        public void ALoginRequestWithoutALoginHandlerIsReportedAsLoginRequired()
        {
            device.Answer = cmd => SimulatedDevice.Reply(126, 42, cmd[10], cmd[11], 0x90, 0x80);

            int result = komm.AdresseLesen(104, 43, 41);

            Assert.Equal(KommProzedurType.UserLoginRequested, result);
        }

        [Fact]
        public void AMemoryAreaIsReadInBlocksAndPutTogether()
        {
            byte[] memory = Enumerable.Range(0, 120).Select(i => (byte)(i * 7)).ToArray();
            device.Answer = cmd =>
            {
                int offset = BitConverter.ToInt32(cmd, 12);
                int count = cmd[18];
                return SimulatedDevice.Reply(201, 42, 100, 127, cmd.Skip(12).Take(7).Concat(memory.Skip(offset).Take(count)).ToArray());
            };
            DumpElementType[] area = new DumpElementType[3];

            int result = komm.SpeicherBereichLesen(0u, 1u, 120, area, 3, 0L);

            Assert.Equal(120, result);
            Assert.Equal(3, device.Commands.Count);
            Assert.Equal(memory, area.SelectMany(e => e.Daten.Take(e.Anzahl)).ToArray());
        }

        [Fact]
        public unsafe void ABlockTransferWritesTheBytesAtTheirOffset()
        {
            byte[] memory = new byte[100];
            device.Answer = cmd =>
            {
                Array.Copy(cmd, 19, memory, BitConverter.ToInt32(cmd, 12), cmd[18]);
                return SimulatedDevice.Reply(0x31, 40, 100, 127, 0, 0);
            };
            DumpElementType[] block = { new DumpElementType() };
            byte[] data = Enumerable.Range(1, 30).Select(i => (byte)i).ToArray();
            Array.Copy(data, block[0].Daten, 30);
            int index = 0, written = 0;

            komm.BlockTransferSchreiben(40u, 1u, 30, block, 1, &index, &written);

            Assert.Equal(30, written);
            Assert.Equal(data, memory.Skip(40).Take(30).ToArray());
        }
    }

    /// <summary>
    /// The device-type searches of SchutzgeraetType over a list the test fills.
    /// </summary>
    public class SchutzgeraetTests
    {
        private class Geraete : SchutzgeraetType
        {
            public Geraete(params string[] nameUndKennung)
            {
                GeraeteListe = nameUndKennung.Select(g => new GeraeteListeType { Name = g.Split(' ')[0], Kennung = g.Split(' ')[1] }).ToArray();
                SchutzgeraeteAnzahl = GeraeteListe.Length;
                Schutzgeraet = new GeraeteListeType();
            }
        }

        [Fact]
        public void ASearchByFileNameLeavesTheDeviceFoundBeforeInTheList()
        {
            Geraete geraete = new Geraete("12345 K1", "67890 K2");
            string pfad = System.IO.Path.GetTempPath();

            Assert.Equal(0, geraete.SucheMitDateiname(System.IO.Path.Combine(pfad, "P67890XX.123")));
            Assert.Equal(0, geraete.SucheMitDateiname(System.IO.Path.Combine(pfad, "P12345XX.123")));
            Assert.Equal(0, geraete.SucheMitDateiname(System.IO.Path.Combine(pfad, "P67890XX.123")));

            Assert.Equal("K2", geraete.Kennung());
        }
    }
}
