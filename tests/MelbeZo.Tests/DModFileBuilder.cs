using System;
using System.IO;
using CsDMod;

namespace MelbeZo.Tests
{
    /// <summary>
    /// writes a small data-model file: three parameters (a selection, an analog value and a
    /// read-only analog value) under one menu entry, all tables of a revision-2 file
    /// </summary>
    internal static class DModFileBuilder
    {
        private static string pad(string s, int n) { return s.PadRight(n); }

        private static dataModel.CMPDescr mp(int x, int y, string fg, string refText, string regText, int adrTyp, int varTyp,
                                              int tabStart, int tabEnd, int min, int max, int def, string unit)
        {
            dataModel.CMPDescr d = new dataModel.CMPDescr();
            d.VobX = x; d.VobY = y;
            // the "EN" field holds the reference text (language 0), the "DE" field the regional text (language 1)
            d.GrpTextEN = pad(fg, 5) + pad(refText, 20);
            d.GrpTextDE = pad(fg, 5) + pad(regText, 20);
            d.EinheitEN = unit; d.EinheitDE = unit;
            d.AdrTyp = adrTyp; d.VarTyp = varTyp;
            d.TabStart = tabStart; d.TabEnd = tabEnd;
            d.Min = min; d.Max = max; d.GrundWert = def;
            // VOB value = raw value * VobMult / 10000; analog values have one decimal place, selections none
            d.VobMult = 1000; d.Nachkomma = tabStart == 0xFFFF ? 1 : 0;
            d.MasterMP = 0xFFFF; d.SWKonfigMP = 0xFFFF; d.SonderMP = 0xFFFF; d.MasterMPinv = 0xFFFF; d.UrsMP = 0xFFFF;
            return d;
        }

        public static string Write(string dir, string name)
        {
            dataModel dm = new dataModel();
            string file = Path.Combine(dir, name);
            CBinFile bin = new CBinFile(file);
            string device = "";
            bin.makeDeviceComment("660", "0001", "0002", "001", "10:00:00", "01.01.2025", "PX 630", "000", "Px30----", "2", ref device);
            string fileComment = "";
            bin.makeFileComment("0002", "10:00:00", "01.01.2025", "0000", "49", "dm", "000", ref fileComment);
            Assert(bin.openFileWrite() == 0);
            Assert(bin.writeFileComment(pad("<dm 000> BinDMod test data model", 60), device, fileComment) == 0);

            dataModel.CMPDescr[] mps =
            {
                mp(100, 1, "MAIN", "General enable", "Freigabe", (int)dataModel.TenAddressTypes.AUSWAHLE, (int)dataModel.TenMPAType.UINT16, 0, 1, 0, 1, 0, ""),
                mp(100, 2, "DTOC", "Pickup", "Ansprechwert", 0, (int)dataModel.TenMPAType.UINT16, 0xFFFF, 0xFFFF, 10, 4000, 200, "A"),
                mp(100, 3, "DTOC", "Delay", "Verzoegerung", 0, (int)dataModel.TenMPAType.UINT16, 0xFFFF, 0xFFFF, 0, 1000, 50, "s"),
            };
            mps[2].AttribReadWrite = 0x0001;
            table(bin, 10, dm.getSizeOfMPDescr(), mps.Length, (i, buf) => dm.writeMPrecord2ByteBuf(mps[i], ref buf));

            string[][] sel = { new[] { "No", "Aus" }, new[] { "Yes", "Einschalten" } };
            table(bin, 20, dm.getSizeOfRecOfTextSelTab(), sel.Length, (i, buf) => dm.writeTextSelTab2ByteBuf(
                new dataModel.CRecOfTextSelTab { TlgrSend = 0, TlgrRecv = 0, MPText = "", TextEN = pad(sel[i][0], 20), TextDE = pad(sel[i][1], 20), IntSend = i, IntRecv = i }, ref buf));
            table(bin, 30, dm.getSizeOfRecConfigMP(), 1, (i, buf) => dm.writeConfigMPTab2byteBuf(new dataModel.CRecConfigMP { Index = 0 }, ref buf));
            dataModel.CMenuTab[] menu =
            {
                new dataModel.CMenuTab { kapNr = "00000000", textEN = pad("P30 data model", 20), textDE = pad("P30 Datenmodell", 20), firstMP = 0xFFFF, lastMP = 0xFFFF },
                new dataModel.CMenuTab { kapNr = "01000000", textEN = pad("Parameters", 40), textDE = pad("Parameter", 40), firstMP = 0xFFFF, lastMP = 0xFFFF },
                new dataModel.CMenuTab { kapNr = "01010000", textEN = pad("Settings", 40), textDE = pad("Einstellungen", 40), firstMP = 0, lastMP = 2 },
            };
            table(bin, 40, dm.getSizeOfRecMenuTree(), menu.Length, (i, buf) => dm.writeMenuTab2byteBuf(menu[i], ref buf));
            table(bin, 50, dm.getSizeOfRecMPIndex(), mps.Length, (i, buf) => dm.writeMPIndex2byteBuf(new dataModel.CRecMPIndex { iMPAddr = mps[i].VobX * 256 + mps[i].VobY, iMPIdx = i }, ref buf));
            table(bin, 60, dm.getSizeOfRecLANNERELGa(), 0, null);
            table(bin, 70, dm.getSizeOfRecVDEWGa(), 0, null);
            table(bin, 80, dm.getSizeOfRecAckMP(), 1, (i, buf) => dm.writeAckMPTab2byteBuf(new dataModel.CRecAckMP { Adr = 0, Index = 0 }, ref buf));
            table(bin, 90, dm.getSizeOfRecBitList(), 0, null);
            table(bin, 100, dm.getSizeOfRecMeasList(), 0, null);
            table(bin, 110, dm.getSizeOfRecWarn(), 0, null);
            string[][] mmi = { new[] { "undefined", "undefiniert" }, new[] { "blocked", "blockiert" }, new[] { "not measured", "nicht gemessen" }, new[] { "overflow", "Ueberlauf" } };
            table(bin, 120, dm.getSizeOfRecMMIText(), mmi.Length, (i, buf) => dm.writeMMIText2byteBuf(new dataModel.CRecMMIText { textEN = mmi[i][0], textDE = mmi[i][1] }, ref buf));
            table(bin, 130, dm.getSizeOfRecModbusAddr(), 0, null);
            Assert(bin.addChecksum() == 0);
            bin.closeFile();
            return file;
        }

        private delegate void FillRecord(int i, byte[] buf);

        private static void table(CBinFile bin, int id, int len, int count, FillRecord fill)
        {
            Assert(bin.writeTableHeaderRev2(id, count, len) == 0);
            for (int i = 0; i < count; i++)
            {
                byte[] buf = new byte[len];
                fill(i, buf);
                Assert(bin.writeByteArr(buf, len) == 0);
            }
        }

        private static void Assert(bool ok)
        {
            if (!ok) throw new InvalidOperationException("writing the test data model failed");
        }
    }
}
