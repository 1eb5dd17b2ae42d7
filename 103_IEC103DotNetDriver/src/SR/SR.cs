/*
 * Declares plain data holders for fixed-layout records and for driver configuration. Most record
 * types expose a static SizeOf that adds the byte widths of their fields in declaration order with
 * no alignment padding. It therefore gives a packed record length, not the size of the managed
 * object, and nothing keeps it in step with the fields automatically. Most array fields are
 * allocated at construction with fixed lengths that those sums repeat. TTempInfo alone has an
 * instance SizeOf, because its length depends on its string. TConfig, TLogikTab, TParamWert and
 * TTextMPTab carry no SizeOf.
 */
namespace IEC103DotNetDriver.SR
{

    internal class TTest
    {
        /// <summary>
        /// Returns 1 + 4 = 5, summed without padding like every SizeOf here.
        /// </summary>
        public static int SizeOf
        {
            get { return sizeof(byte) + sizeof(int); }
        }
        internal char c;
        internal int i;
    }

    internal class TDatenart1000
    {
        /// <summary>
        /// Returns 46: 1 + 4 + 1 + 2 + 1 + 1 + 2 + 2 + 2 for the scalar fields plus 30 for
        /// telefonnummer. It is typed ushort, while TTest and the two TDatenart100 types return
        /// int.
        /// </summary>
        public static ushort SizeOf
        {
            get { return sizeof(byte) + sizeof(uint) + sizeof(byte) + sizeof(ushort) + sizeof(byte) + sizeof(byte) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + 30 * sizeof(byte); }
        }
        public byte schnittstelle;
        public uint baudrate;
        public byte parity;
        public ushort delay;
        public byte adresseStation;
        public byte adresseGeraet;
        public ushort kennungStation;
        public ushort kennungAbzweig;
        public ushort kennungGeraet;
        /// <summary>
        /// Fixed at 30 elements to match the 30 bytes counted in SizeOf, so an array of another
        /// length would no longer agree with it.
        /// </summary>
        public byte[] telefonnummer = new byte[30];
    }

    internal class TDatenart100Kopf
    {
        public static int SizeOf
        {
            // Returns 4, one byte per field.
            get { return sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte); }
        }
        public byte vobX;
        public byte vobY;
        public byte undef;
        public byte anz;
    }

    internal class TDatenart100Verkn
    {
        public static int SizeOf
        {
            // Returns 3: one byte for op and two for wert.
            get { return sizeof(byte) + sizeof(ushort); }
        }
        public byte op;
        public ushort wert;
    }

    internal class TDatenart2
    {
        public static ushort SizeOf
        {
            // Returns 5: 1 + 1 + 2 + 1.
            get { return sizeof(byte) + sizeof(byte) + sizeof(ushort) + sizeof(byte); }
        }
        public byte vobX;
        public byte vobY;
        public ushort wert;
        public byte undef;
    }

    internal class TDatenart200
    {
        public static ushort SizeOf
        {
            // Returns 23, counting the 20 text characters as one byte each even though a .NET char
            // occupies two.
            get { return sizeof(byte) + sizeof(byte) + sizeof(byte) + 20 * sizeof(byte); }
        }
        public byte vobX;
        public byte vobY;
        public byte undef;
        public char[] text = new char[20];
    }

    internal class TDatenart5
    {
        public static ushort SizeOf
        {
            // Returns 7: 1 + 1 + 4 + 1.
            get { return sizeof(byte) + sizeof(byte) + sizeof(int) + sizeof(byte); }
        }
        public byte vobX;
        public byte vobY;
        public int wert;
        public byte undef;
    }

    public class TAuswahlTab
    {
        public static ushort SizeOf
        {
            // Returns 112. Unlike TDatenart200, text is counted with sizeof(char), which is 2 in
            // C#, giving 10*2 + 4*2 + 21*2 + 21*2.
            get { return 10 * sizeof(char) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + 21 * sizeof(char) + 21 * sizeof(char); }
        }
        public char[] MPText = new char[10];
        public ushort TlgrSend;
        public ushort TlgrRecv;
        public ushort IntSend;
        public ushort IntRecv;
        public char[] TextDE = new char[21];
        public char[] TextEN = new char[21];
    }

    public class TBitListTab
    {
        public static ushort SizeOf
        {
            // Returns 3: 2 for wIndex plus 1 for byteKennung.
            get { return sizeof(ushort) + sizeof(byte); }
        }
        public ushort wIndex;
        public byte byteKennung;
    }

    /// <summary>
    /// Holds settings and has no SizeOf. Its char buffers take their lengths from Parameters
    /// constants, so changing one of those constants resizes every buffer that names it.
    /// </summary>
    internal class TConfig
    {
        public bool bKeepConnection;
        public string strDMDir;
        public string strLogDir;
        public string strDebugDir;
        public bool recordTelegram;
        public string cstrDMLanguage;
        public string strResLanguage;
        public ushort wDMLanguage;
        internal ushort wDMLanguageSave;
        public ushort wCyclicPrtclTable;

        public bool bHideServiceAddresses;

        public bool bConvertAllDevices;


        public bool bRegistered;
        public long lLastSend;
        private char[] szDataBits = new char[Parameters.ADRLEN];
        private char[] szStopBits = new char[Parameters.ADRLEN];
        public char[] szMaxResponseTime = new char[Parameters.SHORTBUFLEN];
        private char[] szSerialPortPC = new char[Parameters.SHORTBUFLEN];
        public char[] telegramFilename = new char[Parameters.FILENAMELEN];
        private char[] szLastCall = new char[Parameters.TEXTLEN];
        private char[] szActualDevice = new char[Parameters.SHORTBUFLEN];
        private char[] szDModVersion = new char[Parameters.SHORTBUFLEN];
        internal char[] szManufacturerDevice = new char[Parameters.SHORTBUFLEN];
        private char[] szManufacturerAbbrivated = new char[Parameters.SHORTBUFLEN];
        private char[] szManufacturerShort = new char[Parameters.BUFLEN];
        private char[] szManufacturerLong = new char[Parameters.BUFLEN];
        public char[] szBaudMin = new char[Parameters.SHORTBUFLEN];
        public char[] szBaudMax = new char[Parameters.SHORTBUFLEN];
        public char[] szAdrMin = new char[Parameters.ADRLEN];
        public char[] szAdrMax = new char[Parameters.ADRLEN];
        public char[] szParity = new char[Parameters.ADRLEN];
        public char[] szLastBaud = new char[Parameters.SHORTBUFLEN];
        public char[] szLastFeldAdr = new char[Parameters.ADRLEN];
        public char[] szLastGeraeteAdr = new char[Parameters.ADRLEN];
        public char[] szactGeraeteAdr = new char[Parameters.ADRLEN];
        public char[] szLastParity = new char[Parameters.ADRLEN];
        public char[] szLastIEDAdr = new char[Parameters.ADRLEN];
        public char[] szLastIPAdr = new char[Parameters.SHORTBUFLEN];
        public char[] szLastIPPort = new char[Parameters.SHORTBUFLEN];
        public char[] szLastDModLang = new char[Parameters.SHORTBUFLEN];
        public char[] szLastDModCountryID = new char[Parameters.SHORTBUFLEN];
        public char[] szBaudPZSE = new char[Parameters.SHORTBUFLEN];
        private char[] szCyclicPrtclTimeFormat = new char[Parameters.SHORTBUFLEN];
        private char[] szUserName = new char[Parameters.TEXTLEN];
        private char[] szCompanyName = new char[Parameters.TEXTLEN];
        private char[] szIPAdr1 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr2 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr3 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr4 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr5 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr6 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr7 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr8 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr9 = new char[Parameters.TEXTLEN];
        private char[] szIPAdr10 = new char[Parameters.TEXTLEN];
    }

    public class TKonfigTab
    {
        public static ushort SizeOf
        {
            // Returns 6, one ushort for each of the three fields.
            get { return sizeof(ushort) + sizeof(ushort) + sizeof(ushort); }
        }
        public ushort TlgrSend;
        public ushort TlgrRecv;
        public ushort Index;
    }

    /// <summary>
    /// Has no SizeOf and leaves aIndex and aOp unallocated, so both stay null until a caller
    /// assigns arrays. No code here ties anzItems to their lengths.
    /// </summary>
    public class TLogikTab
    {

        public ushort anzItems;
        public ushort[] aIndex;
        public byte[] aOp;
    }

    public class TMenuTab
    {
        public static ushort SizeOf
        {
            // Returns 188: 9*2 + 41*2 + 41*2 for the char arrays plus 6 for the three ushort
            // fields.
            get { return 9 * sizeof(char) + 41 * sizeof(char) + 41 * sizeof(char) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort); }
        }
        public char[] kapNr = new char[9];
        public ushort firstMP;
        public ushort lastMP;
        public char[] textDE = new char[41];
        public char[] textEN = new char[41];
        public ushort menuId;
    }

    public class TMMITextTab
    {
        public static ushort SizeOf
        {
            // Returns 80: two 20-character arrays at 2 bytes per char.
            get { return 20 * sizeof(char) + 20 * sizeof(char); }
        }
        public char[] textDE = new char[20];
        public char[] textEN = new char[20];
    }

    public class TMPDescrTab
    {
        public static ushort SizeOf
        {
            get
            {
                // Returns 151, with terms in field declaration order. The two 26-character group
                // texts add 52 and the two 11-character unit texts add 22, each character counted
                // as one byte. The scalar fields add 77. Adding, removing or retyping a field
                // needs the matching term changed here.
                return
                    26 * sizeof(byte) + 26 * sizeof(byte) +
                    11 * sizeof(byte) + 11 * sizeof(byte) +
                    sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte) +
                    sizeof(byte) + sizeof(byte) +
                    sizeof(ushort) + sizeof(ushort) +
                    sizeof(byte) +
                    sizeof(ushort) + sizeof(ushort) + sizeof(ushort) +
                    sizeof(ushort) + sizeof(ushort) +
                    sizeof(ushort) + sizeof(ushort) +
                    sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte) +
                    sizeof(ushort) +
                    sizeof(byte) + sizeof(ushort) +
                    sizeof(byte) +
                    sizeof(ushort) + sizeof(byte) + sizeof(ushort) +
                    sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte) +
                    sizeof(ushort) + sizeof(ushort) +
                    sizeof(byte) + sizeof(byte) + sizeof(byte) + sizeof(byte) +
                    sizeof(ushort) +
                    sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) +
                    sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort) + sizeof(ushort);
            }
        }
        /// <summary>
        /// Declared with 26 chars, matching the 26 bytes SizeOf counts for this field.
        /// </summary>
        public char[] GrpTextDE = new char[26];
        public char[] GrpTextEN = new char[26];
        public char[] EinheitDE = new char[11];
        public char[] EinheitEN = new char[11];
        public byte INFin;
        public byte TYPin;
        public byte INFout;
        public byte TYPout;
        public byte VobX;
        public byte VobY;
        public ushort KF1HiWord;
        public ushort KF1LoWord;
        public byte Nachkomma;
        public ushort GrundWert;
        public ushort Min;
        public ushort Max;
        public ushort VobOff;
        public ushort VobMult;
        public ushort TlgrOff;
        public ushort TlgrMult;
        public byte RecvAT;
        public byte RecvDT;
        public byte SendDT;
        public byte ReadDT;
        public ushort VobMultInc;
        public byte Control;
        public ushort ReserveFlags;
        public byte VarTyp;
        public ushort AttribReadWrite;
        public byte MaxMausN;
        public ushort SondNr;
        public byte SponTyp;
        public byte MldgDT;
        public byte MldgAT;
        public byte SendAT;
        public byte TlgrTyp;
        public ushort KF2HiWord;
        public ushort KF2LoWord;
        public byte MarkeTyp;
        public byte MarkeInf;
        public byte VarPuf;
        public byte AdrTyp;
        public ushort Flags;
        public ushort TabStart;
        public ushort TabEnd;
        public ushort VarIndex;
        public ushort XFlagIndex;
        public ushort ParSatzIndex;
        public ushort QuitIndex;
        public ushort UrsMP;
        public ushort MasterMP;
        public ushort SWKonfigMP;
        public ushort SonderMP;
        public ushort MasterMPinv;
    }

    public class TMWListTab
    {
        public static ushort SizeOf
        {
            // Returns 2.
            get { return sizeof(ushort); }
        }
        public ushort wIndex;
    }

    /// <summary>
    /// Has no SizeOf, unlike TDatenart5, which holds the same wert and undef fields.
    /// </summary>
    public class TParamWert
    {
        public int wert;
        public byte undef;
    }

    public class TQuitTab
    {
        public static ushort SizeOf
        {
            // Returns 4.
            get { return sizeof(ushort) + sizeof(ushort); }
        }
        public ushort wAdr;
        public ushort wIndex;
    }

    public class TTextMPTab
    {
        /// <summary>
        /// Has no SizeOf, and the buffer is fixed at 20 characters.
        /// </summary>
        public char[] text = new char[20];
    }

    internal class TTempInfo
    {
        public int SizeOf
        {
            // Computed per instance as 1 for task plus str.Length, so a null or empty str gives 1
            // and "abc" gives 4. Length counts UTF-16 code units, not encoded bytes.
            get { return sizeof(byte) + (string.IsNullOrEmpty(str) ? 0 : str.Length); }
        }
        internal byte task;
        internal string str;
    }
}
