using System;
using System.Runtime.InteropServices;
using System.Text;

namespace CsDMod
{
    public partial class dataModel : dataModelInterface
    {
        #region return codes and enums

        /// <summary>
        /// return codes of the CsDMod functions (0 = ok, errors are negative)
        /// </summary>
        public static class CT
        {
            public const int CSDMOD_INT_OK = 0;
            public const int CSDMOD_ERR_GENERAL = -3;   // no memory for a table
            public const int CSDMOD_ERR_NAME = -4;      // no valid DMod file name
            public const int CSDMOD_ERR_FILE = -6;      // no valid DMod file
            public const int CSDMOD_ERR_REVISION = -7;  // revision or tables not supported
        }

        /// <summary>
        /// address types of a MP (TMPDescr.AdrTyp); MAD_DIZ .. MAD_LIZ have a selection table
        /// </summary>
        public enum TenAddressTypes
        {
            QUIT = 1,
            ZVIS_AUS = 2,
            REG_BIT = 3,
            MAD_DIZ = 4,
            MAD_MIN = 5,
            MAD_MAX = 6,
            MAD_PRA = 7,
            MAD_ZZB = 8,
            MAD_ZWB = 9,
            MAD_WSK = 10,
            MAD_REGTITEL = 11,
            AUSWAHLE = 12,
            MAD_LIZ = 13,
            REG_INT = 14,
            ZVIS_RUECK = 15,
            USTAND_BITE = 16,
            QUALITAET = 17,
            MP_AUS = 18,
            MP_AUS_ZEIT = 19,
            GDZ = 20,
            GDZ_QUIT = 21,
            GDZ_SAMMEL = 22,
            AND_GEN_ANZ = 23,
            DCP_CMD = 24
        }

        /// <summary>
        /// variable types of a MP (TMPDescr.VarTyp)
        /// </summary>
        public enum TenMPAType
        {
            UINT16 = 1,
            INTEGER = 2,
            REAL = 3,
            DIGITAL = 4,    // status register
            ALPHA = 5,
            BASIC_F = 6,
            IPADR = 7,
            TIME = 8
        }

        /// <summary>
        /// entry types, index in TAB_TEXT (same numbers as DPTYP_...)
        /// </summary>
        public enum ETI
        {
            EINZELWERT = 1,
            AUSWAHL_EINZEL = 2,
            AUSWAHL_COM = 3,
            AUSWAHL_LISTE = 4,
            AUSWAHL_LISTE_SYS = 5,
            AUSWAHL_LISTE_SYS_BIT = 6,
            AUSWAHL_EINZEL_SYS = 7,
            EINZELWERT_SYS = 8,
            ETI9 = 9,
            BITFELD = 10,
            TEXT_MP = 11
        }

        /// <summary>
        /// flags of TMPDescr.AttribReadWrite
        /// </summary>
        public enum TenOBJFLAG
        {
            @readonly = ATTRW_READONLY,
            readonlyFPC = ATTRW_READONLYFPC
        }

        /// <summary>
        /// text language of the data model: the "DE" fields hold the texts of language 1
        /// </summary>
        public enum TenLanguage
        {
            GERMANinDAMM = 0,
            ENGLISHinDAMM = 1
        }

        /// <summary>
        /// flags of TMPDescr.KF1HiWord
        /// </summary>
        public enum KF1HiWord_Flags
        {
            ZNerlaubteOverflow = KF1HI_OVERFLOW,
            ZNerlaubteUnendschrittzeit = KF1HI_NOTMEASURED,
            MP_StaticInvisible = KF1HI_INVISIBLE,
            MP_StandardInvisible = 0x2000
        }

        /// <summary>
        /// index of the MMI texts (MMITEXT_...)
        /// </summary>
        public enum TenMMIA
        {
            Blocked = MMITEXT_BLOCKED,
            NotMeasured = MMITEXT_NOTMEASURED,
            Overflow = MMITEXT_OVERFLOW
        }

        /// <summary>
        /// flags of TMPDescr.Flags
        /// </summary>
        public enum TenMPAFlags
        {
            ZBkf = FLG_BLOCKED,
            ServiceInfo = FLG_SERVICEINFO
        }

        /// <summary>
        /// flags of TMPDescr.Control
        /// </summary>
        public enum TenMPAControl
        {
            fbsa = CONTROLFLAG
        }

        /// <summary>
        /// special numbers of TMPDescr.SondNr
        /// </summary>
        public enum TenSondernummernFuncs
        {
            Konfigurationsadresse = SOND_SoftwarekonfigAdr,
            Zeitformel_Zeit = SOND_Uhrzeit
        }

        /// <summary>
        /// value text of the register: real value
        /// </summary>
        public enum TenRegterFlag
        {
            real = 1
        }

        /// <summary>
        /// flags of TMPDescr.KF1LoWord
        /// </summary>
        public enum TenMP_KF1LoWord
        {
            GOM_datum = KF1LO_DATE
        }

        #endregion

        #region text fields

        private static readonly Encoding m_DModTextEncoding = Encoding.GetEncoding(1252);

        /// <summary>
        /// text of a fixed byte field, up to the first 0 byte
        /// </summary>
        private static unsafe string fixedBytesToString(byte* pBytes, int iLen)
        {
            int i = 0;
            while (i < iLen && pBytes[i] != 0)
            {
                i++;
            }
            byte[] bytes = new byte[i];
            Marshal.Copy((IntPtr)pBytes, bytes, 0, i);
            return m_DModTextEncoding.GetString(bytes);
        }

        /// <summary>
        /// copies a text into a fixed byte field, cut to the field, the rest filled with 0
        /// </summary>
        private static unsafe void stringToFixedBytes(string strText, byte* pBytes, int iLen)
        {
            byte[] bytes = m_DModTextEncoding.GetBytes(strText ?? "");
            for (int i = 0; i < iLen; i++)
            {
                pBytes[i] = (i < bytes.Length) ? bytes[i] : (byte)0;
            }
        }

        private static T bytesToStruct<T>(byte[] pByteBuf)
        {
            GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
            object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(), typeof(T));
            handle.Free();
            return (T)thisObject;
        }

        private static void structToBytes<T>(T tRec, ref byte[] pByteBuf, string strTable)
        {
            int size = Marshal.SizeOf(typeof(T));
            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": " + strTable);
            }
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRec, ptr, true);
            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);
        }

        #endregion

        #region MP descriptions

        public unsafe void assignMPrecord(byte[] pByteBuf, out CMPDescr MPDescr)
        {
            CDModFileStructures.TMPDescr t = bytesToStruct<CDModFileStructures.TMPDescr>(pByteBuf);
            MPDescr = new CMPDescr();
            MPDescr.INFin = t.INFin;
            MPDescr.TYPin = t.TYPin;
            MPDescr.INFout = t.INFout;
            MPDescr.TYPout = t.TYPout;
            MPDescr.VobX = t.VobX;
            MPDescr.VobY = t.VobY;
            MPDescr.KF1HiWord = t.KF1HiWord;
            MPDescr.KF1LoWord = t.KF1LoWord;
            MPDescr.Nachkomma = t.Nachkomma;
            MPDescr.GrundWert = t.GrundWert;
            MPDescr.GrpTextDE = fixedBytesToString(t.GrpTextDE, 26);
            // Min and Max are signed for INTEGER points (see getMin/getMax)
            MPDescr.Min = convertFromRaw(t.Min);
            MPDescr.Max = convertFromRaw(t.Max);
            MPDescr.VobOff = t.VobOff;
            MPDescr.VobMult = t.VobMult;
            MPDescr.TlgrOff = t.TlgrOff;
            MPDescr.TlgrMult = t.TlgrMult;
            MPDescr.RecvAT = t.RecvAT;
            MPDescr.RecvDT = t.RecvDT;
            MPDescr.SendDT = t.SendDT;
            MPDescr.ReadDT = t.ReadDT;
            MPDescr.VobMultInc = t.VobMultInc;
            MPDescr.Control = t.Control;
            MPDescr.ReserveFlags = t.ReserveFlags;
            MPDescr.VarTyp = t.VarTyp;
            MPDescr.AttribReadWrite = t.AttribReadWrite;
            MPDescr.MaxMausN = t.MaxMausN;
            MPDescr.SondNr = t.SondNr;
            MPDescr.SponTyp = t.SponTyp;
            MPDescr.MldgDT = t.MldgDT;
            MPDescr.MldgAT = t.MldgAT;
            MPDescr.SendAT = t.SendAT;
            MPDescr.TlgrTyp = t.TlgrTyp;
            MPDescr.KF2HiWord = t.KF2HiWord;
            MPDescr.KF2LoWord = t.KF2LoWord;
            MPDescr.GrpTextEN = fixedBytesToString(t.GrpTextEN, 26);
            MPDescr.EinheitDE = fixedBytesToString(t.EinheitDE, 11);
            MPDescr.EinheitEN = fixedBytesToString(t.EinheitEN, 11);
            MPDescr.MarkeTyp = t.MarkeTyp;
            MPDescr.MarkeInf = t.MarkeInf;
            MPDescr.VarPuf = t.VarPuf;
            MPDescr.AdrTyp = t.AdrTyp;
            MPDescr.Flags = t.Flags;
            MPDescr.TabStart = t.TabStart;
            MPDescr.TabEnd = t.TabEnd;
            MPDescr.VarIndex = t.VarIndex;
            MPDescr.XFlagIndex = t.XFlagIndex;
            MPDescr.ParSatzIndex = t.ParSatzIndex;
            MPDescr.QuitIndex = t.QuitIndex;
            MPDescr.UrsMP = t.UrsMP;
            MPDescr.MasterMP = t.MasterMP;
            MPDescr.SWKonfigMP = t.SWKonfigMP;
            MPDescr.SonderMP = t.SonderMP;
            MPDescr.MasterMPinv = t.MasterMPinv;
        }

        public unsafe void writeMPrecord2ByteBuf(CMPDescr MPDescr, ref byte[] pByteBuf)
        {
            CDModFileStructures.TMPDescr t = new CDModFileStructures.TMPDescr();
            t.INFin = (byte)MPDescr.INFin;
            t.TYPin = (byte)MPDescr.TYPin;
            t.INFout = (byte)MPDescr.INFout;
            t.TYPout = (byte)MPDescr.TYPout;
            t.VobX = (byte)MPDescr.VobX;
            t.VobY = (byte)MPDescr.VobY;
            t.KF1HiWord = (UInt16)MPDescr.KF1HiWord;
            t.KF1LoWord = (UInt16)MPDescr.KF1LoWord;
            t.Nachkomma = (byte)MPDescr.Nachkomma;
            t.GrundWert = (UInt16)MPDescr.GrundWert;
            stringToFixedBytes(MPDescr.GrpTextDE, t.GrpTextDE, 26);
            t.Min = (UInt16)MPDescr.Min;
            t.Max = (UInt16)MPDescr.Max;
            t.VobOff = (UInt16)MPDescr.VobOff;
            t.VobMult = (UInt16)MPDescr.VobMult;
            t.TlgrOff = (UInt16)MPDescr.TlgrOff;
            t.TlgrMult = (UInt16)MPDescr.TlgrMult;
            t.RecvAT = (byte)MPDescr.RecvAT;
            t.RecvDT = (byte)MPDescr.RecvDT;
            t.SendDT = (byte)MPDescr.SendDT;
            t.ReadDT = (byte)MPDescr.ReadDT;
            t.VobMultInc = (UInt16)MPDescr.VobMultInc;
            t.Control = (byte)MPDescr.Control;
            t.ReserveFlags = (UInt16)MPDescr.ReserveFlags;
            t.VarTyp = (byte)MPDescr.VarTyp;
            t.AttribReadWrite = (UInt16)MPDescr.AttribReadWrite;
            t.MaxMausN = (byte)MPDescr.MaxMausN;
            t.SondNr = (UInt16)MPDescr.SondNr;
            t.SponTyp = (byte)MPDescr.SponTyp;
            t.MldgDT = (byte)MPDescr.MldgDT;
            t.MldgAT = (byte)MPDescr.MldgAT;
            t.SendAT = (byte)MPDescr.SendAT;
            t.TlgrTyp = (byte)MPDescr.TlgrTyp;
            t.KF2HiWord = (UInt16)MPDescr.KF2HiWord;
            t.KF2LoWord = (UInt16)MPDescr.KF2LoWord;
            stringToFixedBytes(MPDescr.GrpTextEN, t.GrpTextEN, 26);
            stringToFixedBytes(MPDescr.EinheitDE, t.EinheitDE, 11);
            stringToFixedBytes(MPDescr.EinheitEN, t.EinheitEN, 11);
            t.MarkeTyp = (byte)MPDescr.MarkeTyp;
            t.MarkeInf = (byte)MPDescr.MarkeInf;
            t.VarPuf = (byte)MPDescr.VarPuf;
            t.AdrTyp = (byte)MPDescr.AdrTyp;
            t.Flags = (UInt16)MPDescr.Flags;
            t.TabStart = (UInt16)MPDescr.TabStart;
            t.TabEnd = (UInt16)MPDescr.TabEnd;
            t.VarIndex = (UInt16)MPDescr.VarIndex;
            t.XFlagIndex = (UInt16)MPDescr.XFlagIndex;
            t.ParSatzIndex = (UInt16)MPDescr.ParSatzIndex;
            t.QuitIndex = (UInt16)MPDescr.QuitIndex;
            t.UrsMP = (UInt16)MPDescr.UrsMP;
            t.MasterMP = (UInt16)MPDescr.MasterMP;
            t.SWKonfigMP = (UInt16)MPDescr.SWKonfigMP;
            t.SonderMP = (UInt16)MPDescr.SonderMP;
            t.MasterMPinv = (UInt16)MPDescr.MasterMPinv;
            structToBytes(t, ref pByteBuf, "MPDescription");
        }

        #endregion

        #region text selection table

        public unsafe void assignRecOfTextSelTab(byte[] pByteBuf, out CRecOfTextSelTab RecOfTextSelTab)
        {
            CDModFileStructures.TRecordOfTextSelectionTable t = bytesToStruct<CDModFileStructures.TRecordOfTextSelectionTable>(pByteBuf);
            RecOfTextSelTab = new CRecOfTextSelTab();
            RecOfTextSelTab.TlgrSend = t.TlgrSend;
            RecOfTextSelTab.TlgrRecv = t.TlgrRecv;
            RecOfTextSelTab.MPText = fixedBytesToString(t.MPText, 10);
            RecOfTextSelTab.TextDE = fixedBytesToString(t.TextDE, 21);
            RecOfTextSelTab.IntSend = t.IntSend;
            RecOfTextSelTab.IntRecv = t.IntRecv;
            RecOfTextSelTab.TextEN = fixedBytesToString(t.TextEN, 21);
        }

        public unsafe void writeTextSelTab2ByteBuf(CRecOfTextSelTab RecOfTextSelTab, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecordOfTextSelectionTable t = new CDModFileStructures.TRecordOfTextSelectionTable();
            t.TlgrSend = (UInt16)RecOfTextSelTab.TlgrSend;
            t.TlgrRecv = (UInt16)RecOfTextSelTab.TlgrRecv;
            stringToFixedBytes(RecOfTextSelTab.MPText, t.MPText, 10);
            stringToFixedBytes(RecOfTextSelTab.TextDE, t.TextDE, 21);
            t.IntSend = (UInt16)RecOfTextSelTab.IntSend;
            t.IntRecv = (UInt16)RecOfTextSelTab.IntRecv;
            stringToFixedBytes(RecOfTextSelTab.TextEN, t.TextEN, 21);
            structToBytes(t, ref pByteBuf, "TextSelectionTable");
        }

        #endregion

        #region menu tree

        public unsafe void assignRecOfMenuTab(byte[] pByteBuf, out CMenuTab MenuTab)
        {
            CDModFileStructures.TRecordMenuTree t = bytesToStruct<CDModFileStructures.TRecordMenuTree>(pByteBuf);
            MenuTab = new CMenuTab();
            MenuTab.kapNr = fixedBytesToString(t.kapNr, 9);
            MenuTab.textDE = fixedBytesToString(t.textDE, 41);
            MenuTab.textEN = fixedBytesToString(t.textEN, 41);
            MenuTab.firstMP = t.firstMP;
            MenuTab.lastMP = t.lastMP;
        }

        /// <summary>
        /// the root entry: readDMod doubles its 20 character texts, only the first 20 characters are written
        /// </summary>
        public void writeFirstMenuTab2byteBuf(CMenuTab MenuTab, ref byte[] pByteBuf)
        {
            CMenuTab root = new CMenuTab();
            root.kapNr = MenuTab.kapNr;
            root.textDE = (MenuTab.textDE.Length > MENUETEXTLEN) ? MenuTab.textDE.Substring(0, MENUETEXTLEN) : MenuTab.textDE;
            root.textEN = (MenuTab.textEN.Length > MENUETEXTLEN) ? MenuTab.textEN.Substring(0, MENUETEXTLEN) : MenuTab.textEN;
            root.firstMP = MenuTab.firstMP;
            root.lastMP = MenuTab.lastMP;
            writeMenuTab2byteBuf(root, ref pByteBuf);
        }

        public unsafe void writeMenuTab2byteBuf(CMenuTab MenuTab, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecordMenuTree t = new CDModFileStructures.TRecordMenuTree();
            stringToFixedBytes(MenuTab.kapNr, t.kapNr, 9);
            stringToFixedBytes(MenuTab.textDE, t.textDE, 41);
            stringToFixedBytes(MenuTab.textEN, t.textEN, 41);
            t.firstMP = (UInt16)MenuTab.firstMP;
            t.lastMP = (UInt16)MenuTab.lastMP;
            structToBytes(t, ref pByteBuf, "MenuTree");
        }

        #endregion

        #region MMI texts

        public unsafe void assignRecOfMMIText(byte[] pByteBuf, out CRecMMIText RecMMIText)
        {
            CDModFileStructures.TRecMMIText t = bytesToStruct<CDModFileStructures.TRecMMIText>(pByteBuf);
            RecMMIText = new CRecMMIText();
            RecMMIText.textDE = fixedBytesToString(t.textDE, MMITEXTLEN);
            RecMMIText.textEN = fixedBytesToString(t.textEN, MMITEXTLEN);
        }

        public unsafe void writeMMIText2byteBuf(CRecMMIText RecMMIText, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecMMIText t = new CDModFileStructures.TRecMMIText();
            stringToFixedBytes(RecMMIText.textDE, t.textDE, MMITEXTLEN);
            stringToFixedBytes(RecMMIText.textEN, t.textEN, MMITEXTLEN);
            structToBytes(t, ref pByteBuf, "MMIText");
        }

        #endregion

        #region cyber security tables

        public unsafe void assignRecOfCSObject(byte[] pByteBuf, out CRecCSObject RecCSObject)
        {
            CDModFileStructures.TRecCSObject t = bytesToStruct<CDModFileStructures.TRecCSObject>(pByteBuf);
            RecCSObject = new CRecCSObject(fixedBytesToString(t.CSObjectName, 20), t.CSObjectID);
        }

        public unsafe void writeCSObject2ByteBuf(CRecCSObject RecCSObject, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecCSObject t = new CDModFileStructures.TRecCSObject();
            stringToFixedBytes(RecCSObject.ObjectName, t.CSObjectName, 20);
            t.CSObjectID = (UInt16)RecCSObject.ObjID;
            structToBytes(t, ref pByteBuf, "CSObjectTable");
        }

        /// <summary>
        /// the CS object is stored by its ID (TenAccessObject), as in the MP object table
        /// </summary>
        public unsafe void assignRecOfCSOperObject(byte[] pByteBuf, out CRecCSOperObject RecCSOperObject)
        {
            CDModFileStructures.TRecCSOperObject t = bytesToStruct<CDModFileStructures.TRecCSOperObject>(pByteBuf);
            string strCSObject = (t.CSObjectID < getNumberOfPreDefCSObjects())
                ? getPreDefCSObjectName((TenAccessObject)t.CSObjectID)
                : getCSObjectName(t.CSObjectID);
            RecCSOperObject = new CRecCSOperObject(fixedBytesToString(t.FunctionName, 20), t.ASDU, t.TlgrByte2,
                                                   t.FUN, t.INF, fixedBytesToString(t.ApplActnName, 20), strCSObject);
        }

        public unsafe void writeCSOperObject2ByteBuf(CRecCSOperObject RecCSOperObject, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecCSOperObject t = new CDModFileStructures.TRecCSOperObject();
            stringToFixedBytes(RecCSOperObject.FctName, t.FunctionName, 20);
            t.ASDU = RecCSOperObject.ASDU;
            t.TlgrByte2 = RecCSOperObject.TlgrByte2;
            t.FUN = RecCSOperObject.FUN;
            t.INF = RecCSOperObject.INF;
            stringToFixedBytes(RecCSOperObject.ApplActnName, t.ApplActnName, 20);
            int iObjID = getAccesObjectID(RecCSOperObject.CSObject);
            if (iObjID < 0)
            {
                iObjID = getCSObjectID(RecCSOperObject.CSObject);
            }
            t.CSObjectID = (UInt16)iObjID;
            structToBytes(t, ref pByteBuf, "CSOperObjectTable");
        }

        public unsafe void assignRecOfCSAction(byte[] pByteBuf, out CRecCSAction RecCSAction)
        {
            CDModFileStructures.TRecCSAction t = bytesToStruct<CDModFileStructures.TRecCSAction>(pByteBuf);
            RecCSAction = new CRecCSAction(fixedBytesToString(t.FunctionName, 20), t.ASDU, (byte)t.ActionID,
                                           fixedBytesToString(t.CSAction, 20));
        }

        public unsafe void writeCSAction2ByteBuf(CRecCSAction RecCSAction, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecCSAction t = new CDModFileStructures.TRecCSAction();
            stringToFixedBytes(RecCSAction.ActionName, t.FunctionName, 20);
            t.ASDU = RecCSAction.ASDU;
            t.ActionID = RecCSAction.ActionID;
            stringToFixedBytes(RecCSAction.CSAction, t.CSAction, 20);
            structToBytes(t, ref pByteBuf, "CSActionTable");
        }

        #endregion
    }
}
