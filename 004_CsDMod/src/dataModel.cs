/*
 * Holds the state and constants of a partial dataModel class that implements dataModelInterface.
 * The instance fields are int counters, arrays of record types and strings that together describe
 * one loaded data model. Beside them sit many int, byte and string constants used as bit masks,
 * table and menu numbers, special address types, and object and action keys. The constructor
 * stores only its two bool arguments, so every other instance field keeps its language default
 * (zero, null or false) until other members of the class assign it. CountryCodes is static and is
 * therefore shared by all instances. Many numeric constants come in runs whose values follow a
 * simple formula, and several names share one value, which matters when they are combined in masks
 * or used as switch labels.
 */
using System;
using System.Collections.Generic;

namespace CsDMod
{
    /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/dataModel/*'/>
    public partial class dataModel : dataModelInterface
    {
        /// <summary>
        /// Starts as false, because the constructor does not set it.
        /// </summary>
        private bool m_bCSDataAdded;

        // debug variable used to check the code only
        private bool debug = false;

        // values only used in German Data Model
        private const string strPatternManTripCmd = "man\\. trip cmd";
        /// <summary>
        /// These patterns contain no regular-expression metacharacters. The escaped dot in the
        /// pattern just above is the only character that needed escaping.
        /// </summary>
        private const string strPatternTest = "test";
        private const string strPatternTrigger = "Trigger";
        private const string strPatternGenEnable = "General enable";
        private const string strPatternDevSelectKey = "Device selection key";
        private const string strPatternDevOPENkey = "Device OPEN key";
        private const string strPatternDevCLOSEkey = "Device CLOSE key";
        private const string strPatternLclRmtKey = "Local/Remote key";
        /// <summary>
        /// "Reset" is a prefix of strPatternLEDReset's "Reset indicat", so any text that matches
        /// the longer pattern also contains the shorter one. Where both are tested, the longer one
        /// has to be checked first, or the two cannot be told apart.
        /// </summary>
        private const string strPatternReset = "Reset";
        private const string strPatternLEDReset = "Reset indicat";

        // Listen
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/DISTURBANCELIST/*'/>
        public const byte DISTURBANCELIST = 0x01;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/GROUNDFAULTLIST/*'/>
        public const byte GROUNDFAULTLIST = 0x02;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/OVERLOADLIST/*'/>
        public const byte OVERLOADLIST = 0x04;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/POWERSWINGLIST/*'/>
        public const byte POWERSWINGLIST = 0x08;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/MONITORINGBUFFER/*'/>
        public const byte MONITORINGBUFFER = 0x10;

        //------------------ Globale Variablen ------------------
        private bool m_bIsDataModelLoaded;
        /// <summary>
        /// This is a long, so it can hold a size above int's 2,147,483,647 limit. Like the int
        /// counters that follow, it reads zero until assigned.
        /// </summary>
        private long m_DModFileSize;
        /// <summary>
        /// These counters are fields separate from the arrays declared below, so nothing keeps them
        /// equal to an array's Length. Code that replaces or resizes a table has to update the
        /// matching counter itself.
        /// </summary>
        private int m_iAnzMPDescr;
        private int m_iAnzAuswahlTab;
        private int m_iAnzKonfigTab;
        private int m_iAnzMenuTab;
        private int m_iAnzQuitTab;
        private int m_iAnzBitListTab;
        private int m_iAnzMWListTab;
        private int m_iAnzMMITextTab;
        private int m_iAnzMPLogikTab;
        private int m_iAnzMPControl;
        private int m_iAnzTextMPTab;
        private int m_iAnzMPIdxTab;
        private int m_iAnzLANNERELGaTab;
        private int m_iAnzVDEWGaTab;
        private int m_iAnzWarnTab;
        private int m_iAnzModbusAddrTab;
        private int m_iAnzCSObjects;
        private int m_iAnzCSMPObjects;
        private int m_iAnzCSOperObjects;
        private int m_iAnzCSActions;

        //MP-Datenpunkt Tabelle
        internal CMPDescr[] m_MPDescrTab;
        //'Auswahl-Text-Tabelle
        private CRecOfTextSelTab[] m_AuswahlTab;
        //'Konfigurations-Tabelle
        private CRecConfigMP[] m_KonfigTab;
        //'Menü-Tabelle
        private CMenuTab[] m_MenuTab;
        //'Quittierungs-Tabelle
        private CRecAckMP[] m_AckTab;
        //'Meldelisten-Tabelle
        private CRecBitList[] m_BitListTab;
        // Zaehlerlisten-Tabelle
        private CRecMeasList[] m_MWListTab;
        // Standard Meldetexte fuer PMAC
        private CRecMMIText[] m_MMITextTab;

        //'globale Tabellen
        private TParamWert[] m_ParamWert;
        /// <summary>
        /// Unlike the neighbouring tables, this one holds bare ushort values (0 to 65535) rather
        /// than record objects.
        /// </summary>
        private ushort[] m_wLogikTabList;
        private TLogikTab[] m_LogikTab;
        private TTextMPTab[] m_TextMPTab;
        private CRecMPIndex[] m_MPIndexTab;
        private CRecLANNERELGa[] m_LANNERELGaTab;
        private CRecVDEWGa[] m_VDEWGaTab;
        private CRecWarn[] m_WarnTab;
        private CRecModbusAddr[] m_ModbusAddrTab;
        /// <summary>
        /// All of these table arrays are null after construction. Indexing one, or reading its
        /// Length, before it is assigned throws NullReferenceException.
        /// </summary>
        private CRecMPAccessObject[] m_CSMPObjectTab;
        private CRecCSObject[] m_CSObjectsTab;
        private CRecCSOperObject[] m_CSOperObjectsTab;
        private CRecCSAction[] m_CSActionsTab;

        //'Datamodell-Version verschiedene Datamodelle können mit einem Setup2.exe Datamodell 'verarbeitet werden)
        private int m_iSprache;
        /// <summary>
        /// Reads 0 until assigned. 0 is also the value of PRODUCTRANGE_UNKNOWN below, so an
        /// untouched field compares equal to that constant.
        /// </summary>
        private int m_iProductRange;

        /// <summary>
        /// These index fields default to 0, which is itself a valid array index. A zero here
        /// therefore cannot by itself signal that no index was found.
        /// </summary>
        private int m_iIndexMPAChangeEnable;
        private int m_iIndexMPA_60_00;
        private int m_iIndexMPA_61_00;

        /// <summary>
        /// String fields default to null, not to an empty string. Calling an instance method such
        /// as Length or Trim on one before it is assigned throws NullReferenceException.
        /// </summary>
        private string m_szDModVersion;
        private string m_szGeraeteTyp;
        private string m_szHersteller;
        private string m_szDModRev;

        private string m_strCountryCode;
        /// <summary>
        /// Defaults to 0, which is a valid index into CountryCodes. A zero value is therefore
        /// indistinguishable from a choice of that array's first entry.
        /// </summary>
        private int m_iCountryCodeIndex;
        private string m_strProturaFontName;

        private string m_strTextVersDMod;

        /// <summary>
        /// False until assigned, since the constructor leaves it untouched.
        /// </summary>
        private bool m_bHideServiceMP;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/CountryCodes/*'/>
        public static CountryCodeItems[] CountryCodes = 
        {
            new CountryCodeItems("Ansicht", "", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("USA", "001", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Australia (contact Galrotec)", "061", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("China", "086", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Germany (UTF8)", "491", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Japan (contact Galrotec)", "081", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Korea (contact Galrotec)", "082", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Russian (contact Galrotec)", "007", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Polish (UTF8)", "048", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("India (contact Galrotec)", "091", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("Irish (Latin1)", "353", "Scada Protura Font", IntPtr.Zero),
            new CountryCodeItems("France (Latin1)", "033", "Scada Protura Font", IntPtr.Zero)
        };

        //------------------ Konstanten ------------------
        // Base offset for a user defined DModule
        public const int DMODVersionsRejuvenated = 650; // Version for Software version History

        /// <summary>
        /// The four values are sparse (2, 5, 100, 200). They work as distinct case labels but not
        /// as consecutive array indexes.
        /// </summary>
        private const int DATENART2 = 2;
        private const int DATENART5 = 5;
        private const int DATENART100 = 100;
        private const int DATENART200 = 200;

        /// <summary>
        /// BUFSIZ further down (1024) is twice BUFLEN (512), which is twice TEXTLEN (256).
        /// SHORTBUFLEN (20) equals ADRTEXTLEN and most of the public text lengths.
        /// </summary>
        private const int DMODDLLVERSION = 500;
        private const int SHORTBUFLEN = 20;
        private const int BUFLEN = 512;
        private const int TEXTLEN = 256;

        /// <summary>
        /// Declared as a double, so dividing an integer by it is done in floating point and keeps
        /// the fraction. For example, 12345 / 10000.0 gives 1.2345, whereas an int 10000 would give
        /// 1.
        /// </summary>
        private const double SKAL_FAKTOR = 10000.0;

        /// <summary>
        /// 0x7FFF is 32767, the largest value a signed 16-bit integer can hold.
        /// </summary>
        private const int TLGR_NOTMEASURED = 0x7FFF;

        // MP-Indextabelle
        private const int TABID_MPDESCR = 10;
        /// <summary>
        /// The table identifiers run from 10 to 130 in steps of ten, then from 200 to 230 for the
        /// last four. All values are distinct, so each can be a case label in the same switch.
        /// </summary>
        private const int TABID_MPTEXTREC = 20;
        private const int TABID_MPKONFIG = 30;
        private const int TABID_MPMENU = 40;
        private const int TABID_MPINDEX = 50;
        private const int TABID_AEGGA = 60;
        private const int TABID_VDEWGA = 70;
        private const int TABID_MPQUIT = 80;
        private const int TABID_BITLEISTE = 90;
        private const int TABID_MWLIST = 100;
        private const int TABID_SCHUTZWARNUNG = 110;
        private const int TABID_MMITEXT = 120;
        private const int TABID_MODBUS = 130;
        private const int TABID_CSOBJECTS = 200;
        private const int TABID_CSMPOBJECT = 210;
        private const int TABID_CSOPERATINGOBJ = 220;
        private const int TABID_CSACTIONS = 230;

        // fuer den m_szStatusList

        private const int FLG_KALTSTART = 0x0001;
        /// <summary>
        /// Each FLG_ value is a single bit (0x0001 to 0x0800, with 0x0008 and 0x0020 unused), so
        /// several can be combined with OR and tested with AND. For example, FLG_KOMMEND |
        /// FLG_GEHEND = 0x0600, and (status &amp; FLG_KOMMEND) != 0 tests the first of them.
        /// </summary>
        private const int FLG_WARMSTART = 0x0002;
        private const int FLG_ONLINE = 0x0004;
        private const int FLG_BLOCKED = 0x0010;
        private const int FLG_SERVICEINFO = 0x0040;      // DATENART2
        private const int FLG_EINZELSENDBAR = 0x0080;
        private const int FLG_EQUIT = 0x0100;
        private const int FLG_KOMMEND = 0x0200;
        private const int FLG_GEHEND = 0x0400;
        private const int FLG_CHECKSUM = 0x0800;

        // fuer den m_szModBusFC1Hi
        private const int KF1HI_resetNibble0 = 0xFFF0; //D15-12 alle zuruecksetzen
        /// <summary>
        /// The reset masks are meant for AND: x &amp; mask keeps only the bits that are 1 in the
        /// mask. By value, 0xFFF0 clears D0–D3 and 0xFF0F clears D4–D7. For example, 0x1234 &amp;
        /// 0xFF0F = 0x1204.
        /// </summary>
        private const int KF1HI_resetNibble1 = 0xFF0F; //D11-8 alle zuruecksetzen
        /// <summary>
        /// 0xFFEF differs from 0xFFFF only in bit 4 (0x0010), so AND clears just that bit. Because
        /// these masks are int, their bits 16–31 are zero, so AND also clears any higher bits of an
        /// int operand. For example, 0x10010 &amp; 0xFFEF = 0.
        /// </summary>
        private const int KF1HI_resetNibble2Bit0 = 0xFFEF; //D7-4 Bit0,4 zuruecksetzen
        /// <summary>
        /// Bit 9 (0x0200) and bit 10 (0x0400) are separate flags. Setting both gives 0x0600, and
        /// each is tested on its own with AND.
        /// </summary>
        private const int KF1HI_OVERFLOW = 0x0200; //D9
        private const int KF1HI_NOTMEASURED = 0x0400; //D10
        /// <summary>
        /// 0xFF7F clears only bit 7 (0x0080), leaving the rest of the low 16 bits unchanged.
        /// </summary>
        private const int KF1HI_resetNibble2Bit03 = 0xFF7F; //D4-7 Bit3 zuruecksetzen
        /// <summary>
        /// Bit 12. Republished below as the public IdcKF1_INVISIBLE.
        /// </summary>
        private const int KF1HI_INVISIBLE = 0x1000; //D12
        /// <summary>
        /// 0xDFFF clears only bit 13 (0x2000).
        /// </summary>
        private const int KF1HI_resetNibble3Bit32 = 0xDFFF;
        /// <summary>
        /// KF1HI_INV_BCKP and KF1HI_RESET_INV_BCKP are 16-bit complements, so x | 0x4000 sets bit
        /// 14 and x &amp; 0xBFFF clears it again without touching any other low bit.
        /// </summary>
        private const int KF1HI_INV_BCKP = 0x4000;
        private const int KF1HI_RESET_INV_BCKP = 0xBFFF;
        /// <summary>
        /// 0x7FFF clears only bit 15, the top bit of a 16-bit word.
        /// </summary>
        private const int KF1HI_resetNibble3Bit38 = 0x7FFF; //D0-3 alle Bit3 zuruecksetzen

        // fuer den m_szModBusFC1Lo
        private const int KF1LO_EINSCH = 0x0002; //D1
        /// <summary>
        /// Each KF1LO_ value is one bit, matching the D number in its comment. Together they
        /// combine into 0x23C2 without overlap.
        /// </summary>
        private const int KF1LO_DATE = 0x0040; //D6
        private const int KF1LO_STATIONADRPC = 0x0080; //D7
        private const int KF1LO_DEVICEADRPC = 0x0100; //D8
        private const int KF1LO_BAUDRATEPC = 0x0200; //D9
        private const int KF1LO_NETFREQ = 0x2000; //D13

        // fuer den m_szModBusFC2Hi
        private const int KF2HI_STATIONADRILSA = 0x0001; //D0
        /// <summary>
        /// 0x8000 is the top bit of a 16-bit word. It is 32768 as an unsigned value but negative if
        /// the word is read as a signed short.
        /// </summary>
        private const int KF2HI_DEVICEADRILSA = 0x0002; //D1
        private const int KF2HI_BAUDRATEILSA = 0x8000; //D15

        // fuer den m_iAttrW
        private const int ATTRW_READONLY = 0x0001;
        /// <summary>
        /// READONLY (bit 0), WRITEONLY (bit 1) and PASSWORT (bit 3) are separate bits, so one
        /// attribute word can carry any combination of them.
        /// </summary>
        private const int ATTRW_WRITEONLY = 0x0002;
        private const int ATTRW_PASSWORT = 0x0008;

        /// <summary>
        /// Each RESET_ constant is the 16-bit complement of its flag: 0x4000 pairs with 0xBFFF and
        /// 0x8000 with 0x7FFF. AND with the RESET value clears exactly that flag bit.
        /// </summary>
        private const int ATTRW_ROFPC_BCKP = 0x4000;
        private const int ATTRW_READONLYFPC = 0x8000;
        private const int RESET_ATTRW_ROFPC_BCKP = 0xBFFF;
        private const int RESET_ATTRW_READONLYFPC = 0x7FFF;

        /// <summary>
        /// These public consts expose the values of private flags. Because C# inlines const values
        /// into calling assemblies at compile time, changing them requires recompiling every
        /// caller.
        /// </summary>
        public const int IdcKF1_INVISIBLE = KF1HI_INVISIBLE;
        public const int IdcATTRW_READONLYFPC = ATTRW_READONLYFPC;

        private const int CONTROLFLAG = 0x01;

        // The same list number as INCOM_LISTTYPE
        private const int STOERFALLLISTE = 0x01;
        /// <summary>
        /// STOERFALLLISTE through BETRIEBSSPEICHER hold the same five values (0x01 to 0x10) as the
        /// public byte constants DISTURBANCELIST through MONITORINGBUFFER above, but typed int.
        /// Each is one bit, so a set of lists is an OR, e.g. ERDSCHLUSSLISTE | UEBERLASTLISTE =
        /// 0x06.
        /// </summary>
        private const int ERDSCHLUSSLISTE = 0x02;
        private const int UEBERLASTLISTE = 0x04;
        private const int PENDELLISTE = 0x08;
        private const int BETRIEBSSPEICHER = 0x10;

        // Measurement window list definitions
        private const int MWLIST_ANZMW = 40; // Anzahl der Plätze je messwertliste, Auswahl des Menüpunkts
        /// <summary>
        /// The start offsets are MWLIST_ANZMW (40) apart, so list k (0 to 3) occupies slots 40k to
        /// 40k+39. For example, the Pendelung list starts at 120 and ends at 159, giving 160 slots
        /// in all.
        /// </summary>
        private const int MWLIST_STFSTART = 0; // Start messwertliste Störfall
        private const int MWLIST_ERDSCHLUSSSTART = 40; // Start messwertliste Erdschluss
        private const int MWLIST_UEBERLASTSTART = 80; // Start messwertliste Überlast
        private const int MWLIST_PENDELUNGSTART = 120;  // Start messwertliste Pendelung

        // Reset-Adressen
        private const int ADRTYP_SPEICHERRESET_START = 31;
        /// <summary>
        /// START and END bound an inclusive range of seven address types, 31 to 37. A check needs
        /// START &lt;= t &amp;&amp; t &lt;= END. The range includes 35 and 37, the values of
        /// SOND_QuittBetriebssp and SOND_QuittServicesp.
        /// </summary>
        private const int ADRTYP_SPEICHERRESET_END = 37;

        // Adressentyp 31-37 fuer Speicherreset
        private const string szMORETEXT = " -->";

        /// <summary>
        /// szMORETEXT above is four characters, a leading space followed by the arrow. Its length
        /// counts when it is appended to text limited to one of these lengths.
        /// </summary>
        private const int ADRTEXTLEN = 20;
        private const int BUFSIZ = 1024;
        /// <summary>
        /// Most public text lengths are 20. FKTGRPTEXTLEN (5) and EINHEITTEXTLEN (10) are the
        /// exceptions.
        /// </summary>
        public const int FKTGRPTEXTLEN = 5;
        public const int EINHEITTEXTLEN = 10;
        public const int TABTEXTLEN = 20;
        public const int TEXTMPLEN = 20;
        public const int MENUETEXTLEN = 20;
        public const int MENUEKURZTEXTLEN = 20;

        public const int MMITEXTLEN = 20;

        public const int AENDERUNGSFLAG = 0xA9;
        /// <summary>
        /// 16 equals the number of SOND_Paramtersatz constants below, which run from 1 to 16.
        /// </summary>
        public const int MAXPARSUBSETS = 16;

        // Tatsaechlich verwendete KENNUNG im Binaerfiles, deshalb nicht *eindeutig*, muss nn Kennung compliant sein
        private const string strBINFILETYPE_BAY = "bt";
        /// <summary>
        /// Each file-type code is a distinct pair of lowercase letters. Ordinary string equality is
        /// case-sensitive, so "DM" would not equal strBINFILETYPE_DMOD.
        /// </summary>
        private const string strBINFILETYPE_SETTINGS = "se";
        private const string strBINFILETYPE_DISTURBANCE = "df";
        private const string strBINFILETYPE_MACRO = "mf";
        private const string strBINFILETYPE_CHARSET = "cs";   // Characterset file, to display the PanelCover digits
        private const string strBINFILETYPE_DMOD = "dm";
        private const string strBINFILETYPE_HWDESCR = "hw";

        // Language number
        private const int DMTEXT_ENGLISCH = 0;
        /// <summary>
        /// Values 0 and 1 are reused by DMTEXT_REFERENCE and DMTEXT_REGIONAL below, so a bare 0 or
        /// 1 does not show which of the two pairs it belongs to.
        /// </summary>
        private const int DMTEXT_DEUTSCH = 1;

        // Regional Options 
        public const int DMTEXT_REFERENCE = 0;
        /// <summary>
        /// Public and const, so these values are compiled into calling code just like the flag
        /// constants above.
        /// </summary>
        public const int DMTEXT_REGIONAL = 1;

        // PI Mehr Weg, Mehr Sicherheit IEC communication
        private const string szCntryCodeChinese = "086";

        // V2.1 Revision (ab 04/2009, 05/2009 => 1; ab Juli 2009 => 2)
        private const int DMODREV = 2;

        // V2.2 (Nachrevisionen in Doku)
        private const int PARDATREV_10 = 10;
        /// <summary>
        /// PARDATREV_10 and PARDATREV_11 sit well above DMODREV (2), so the two kinds of revision
        /// number cannot be confused by value.
        /// </summary>
        private const int PARDATREV_11 = 11;
        
        /// <summary>
        /// The product ranges run consecutively from 0 to 5, and 0 means unknown. An int field
        /// never assigned therefore reads as PRODUCTRANGE_UNKNOWN.
        /// </summary>
        private const int PRODUCTRANGE_UNKNOWN  = 0;
        private const int PRODUCTRANGE_PG89_8BIT= 1;
        private const int PRODUCTRANGE_PG89     = 2;
        private const int PRODUCTRANGE_PG88     = 3;
        private const int PRODUCTRANGE_P20      = 4;
        private const int PRODUCTRANGE_P30      = 5;

        /// <summary>
        /// DPTYP_ values are a plain sequence from 0 to 11. Each stands alone and they must not be
        /// ORed together, unlike the MPATYP_ bits below.
        /// </summary>
        public const int DPTYP_UNDEF = 0;
        public const int DPTYP_ANALOG = 1;
        public const int DPTYP_AUSWAHLTAB = 2;
        public const int DPTYP_KONFIGTAB = 3;
        public const int DPTYP_MAUSN = 4;
        public const int DPTYP_LOGIK = 5;
        public const int DPTYP_EMW_A = 6;
        public const int DPTYP_EMW_T = 7;
        public const int DPTYP_RESET = 8;
        public const int DPTYP_DNP = 9;
        public const int DPTYP_BITSTREAM = 10;
        public const int DPTYP_TEXT = 11;

        public const int MPATYP_UNDEF = 0;
        /// <summary>
        /// Each MPATYP_ value is one bit, from 0x01 to 0x80, so a set of access types fits into one
        /// byte. For example, MPATYP_WORD | MPATYP_TEXT = 0x81.
        /// </summary>
        public const int MPATYP_WORD = 0x01;
        public const int MPATYP_INT = 0x02;
        public const int MPATYP_DWORD = 0x04;
        public const int MPATYP_KONFIG = 0x08;
        public const int MPATYP_LOGIK = 0x10;
        public const int MPATYP_MAUSN = 0x20;
        public const int MPATYP_DNP = 0x40;
        public const int MPATYP_TEXT = 0x80;

        /// <summary>
        /// Above 0x7FFF, these read as negative when taken as signed 16-bit values: 0xC001 is
        /// −16383, 0xC002 is −16382 and 0xFFFF is −1.
        /// </summary>
        public const int MPA_NOTMEASURED = 0xC001;
        public const int MPA_OVERFLOW = 0xC002;
        public const int MPA_BLOCKED = 0xFFFF;

        /// <summary>
        /// Two distinct values, 1 and 2. The default 0 of an unassigned int matches neither.
        /// </summary>
        private const int TEXTTAB_AUS = 1;
        private const int TEXTTAB_EIN = 2;





        //Einhalten der Reihenfolge  MMITEXT_UNDEF=0
        public const int MMITEXT_UNDEF = 0;    // War MMITEXT_LEER
        /// <summary>
        /// UNDEF through MAXVALUE run without gaps from 0 to 14. The DNP class texts jump to 34–38
        /// and the logic texts to 41–45, so a loop from 0 to MMITEXT_MAXVALUE does not reach them.
        /// </summary>
        public const int MMITEXT_BLOCKED = 1;    // MPValTelOverflow
        public const int MMITEXT_NOTMEASURED = 2;    // MPValTelUnderflow
        public const int MMITEXT_OVERFLOW = 3;
        public const int MMITEXT_START = 4;
        public const int MMITEXT_END = 5;
        public const int MMITEXT_TIME = 6;
        public const int MMITEXT_YES = 7;
        public const int MMITEXT_NO = 8;
        public const int MMITEXT_FIRST = 9;
        public const int MMITEXT_ACTIVE = 10;
        public const int MMITEXT_CANCEL = 11;
        public const int MMITEXT_NUMBER = 12;
        public const int MMITEXT_EVENT = 13;
        public const int MMITEXT_MAXVALUE = 14;

        // DNPClass
        public const int MMITEXT_DNPCLASSNONE = 34;
        /// <summary>
        /// The class texts are consecutive, so MMITEXT_DNPCLASS0 + n gives class n for n from 0 to
        /// 3. For example, 35 + 2 = 37 = MMITEXT_DNPCLASS2.
        /// </summary>
        public const int MMITEXT_DNPCLASS0 = 35;
        public const int MMITEXT_DNPCLASS1 = 36;
        public const int MMITEXT_DNPCLASS2 = 37;
        public const int MMITEXT_DNPCLASS3 = 38;

        // Block Logic text
        public const int MMITEXT_NOT = 41;
        /// <summary>
        /// The five logic texts are consecutive, 41 to 45, starting with MMITEXT_NOT.
        /// </summary>
        public const int MMITEXT_OR = 42;
        public const int MMITEXT_ORNOT = 43;
        public const int MMITEXT_AND = 44;
        public const int MMITEXT_ANDNOT = 45;

        private const int OP_UNDEF = 0x1;
        /// <summary>
        /// Each OP_ value is one bit, from 0x01 to 0x80, so operators combine in one byte. For
        /// example, OP_OR | OP_NOT = 0x22.
        /// </summary>
        private const int OP_OR = 0x2;
        private const int OP_AND = 0x4;
        private const int OP_LB = 0x8;
        private const int OP_RB = 0x10;
        private const int OP_NOT = 0x20;
        private const int OP_ORNOT = 0x40;
        private const int OP_ANDNOT = 0x80;

        /// <summary>
        /// The OP_CLASS bits reuse values of the OP_ bits above: 0x08 is OP_LB, 0x20 OP_NOT, 0x02
        /// OP_OR, 0x40 OP_ORNOT and 0x04 OP_AND. The two sets therefore cannot share one mask.
        /// Their bit order is also not their class order: CLASS1 &lt; CLASS3 &lt; CLASSNONE &lt;
        /// CLASS0 &lt; CLASS2.
        /// </summary>
        private const int OP_CLASSNONE = 0x08;
        private const int OP_CLASS0 = 0x20;
        private const int OP_CLASS1 = 0x02;
        private const int OP_CLASS2 = 0x40;
        private const int OP_CLASS3 = 0x04;

///  ---- Tabelle der Menuenummern  --
        private const int MENUID_NOID = 0;
        private const int MENUID_PARAMETER = 100;
        /// <summary>
        /// Parameter set n is MENUID_PARAMETER + n for n from 1 to 8. For example, 100 + 3 = 103 =
        /// MENUID_PS3.
        /// </summary>
        private const int MENUID_PS1 = 101;
        private const int MENUID_PS2 = 102;
        private const int MENUID_PS3 = 103;
        private const int MENUID_PS4 = 104;
        private const int MENUID_PS5 = 105;
        private const int MENUID_PS6 = 106;
        private const int MENUID_PS7 = 107;
        private const int MENUID_PS8 = 108;

        /// <summary>
        /// The menu numbers group by hundreds: 100 to 134 under MENUID_PARAMETER, 200 for
        /// MENUID_BETRIEB, and 300 to 320 under MENUID_EREIGNISSE.
        /// </summary>
        private const int MENUID_KENNWERTE = 121;

        private const int MENUID_KONFIGPARAMETER = 125;

        private const int MENUID_FKTPARAMETER = 132;
        private const int MENUID_GLOBAL = 133;
        private const int MENUID_HAUPTFKT = 134;

        // Betrieb Ubersichten
        private const int MENUID_BETRIEB = 200;

        // Eregnisse
        private const int MENUID_EREIGNISSE = 300;
        private const int MENUID_EREIGNISZAEHLER = 320;

 /// ------  Liste der speziellen Adresstypen ---------

        private const int SOND_NONE = 0;  // Normaler Eintrag

        /// <summary>
        /// Many values in this first group repeat values from the longer list below: 20, 23, 24,
        /// 30, 31, 34, 50, 96–99, 196, 197 and 199. Two such names denote the same number, and C#
        /// rejects both as case labels in one switch.
        /// </summary>
        private const int SOND_SWKONFIG = 20;
        private const int SOND_MMIPWD1 = 23;
        private const int SOND_MMIPWD2 = 24;

        private const int SOND_DATE = 30; // Datum/Uhrzeit vom HW
        private const int SOND_TIME = 31;
        private const int SOND_DATE_SOFTWARE = 34; // Datum der Software

        private const int SOND_AKANAL = 50;

        /// <summary>
        /// BESTELLNR_1 is 97 and BESTELLNR_2 is 96, the reverse of their suffix order. They equal
        /// SOND_Bestell_Nrhigh and SOND_Bestell_Nrlow below, whereas FNR_1 (98) equals
        /// SOND_F_Nummer_low.
        /// </summary>
        private const int SOND_BESTELLNR_1 = 97;
        private const int SOND_BESTELLNR_2 = 96;
        private const int SOND_FNR_1 = 98;
        private const int SOND_FNR_2 = 99;
        private const int SOND_DUMPLESEN = 196;
        private const int SOND_TYPEOFBAY = 197;
        private const int SOND_MASTERINV = 199;  // fuer Master-Unsichtb
        // Dynamische IP-Adresse (Protura 3.0)
        private const int SOND_IPADR_1 = 700;
        /// <summary>
        /// The four IP address parts are consecutive, so part n is 699 + n for n from 1 to 4, e.g.
        /// 699 + 3 = 702 = SOND_IPADR_3.
        /// </summary>
        private const int SOND_IPADR_2 = 701;
        private const int SOND_IPADR_3 = 702;
        private const int SOND_IPADR_4 = 703;
        // Protura 2.0 
        private const int SOND_P20_DEVTYP_1 = 801;
        /// <summary>
        /// The P20 entries run consecutively from 801 to 806.
        /// </summary>
        private const int SOND_P20_DEVTYP_2 = 802;
        private const int SOND_P20_DEVTYP_3 = 803;
        private const int SOND_P20_FREF_1 = 804;
        private const int SOND_P20_FREF_2 = 805;
        private const int SOND_P20_SWVERSION = 806; //UTG

        // setzt voraus, dass die Listen fortlaufend ausgelesen werden
        private const int QUIT_BSP = 35;   // Betriebsspeicher quittieren, Control-Seite

        /// <summary>
        /// Each list's acknowledge value is its first entry plus 8, and the lists start 10 apart.
        /// For example, ES1 is 51 and QUIT_ES_LIST is 59, then UEB1 is 61. These values equal
        /// SOND_Erdschlußspeicher1, SOND_QuittErdschlußsp and SOND_Überlastspeicher1 below.
        /// </summary>
        private const int QUIT_STF_LIST = 49; // Umschaltung auf Uebersichtsseite
        private const int ES1 = 51;           // Erdschluss Liste
        private const int QUIT_ES_LIST = 59;  // Erdschlussliste Weiterschaltung, Uebrsicht/Quittierung
        private const int UEB1 = 61;          // Ueberast Liste
        private const int QUIT_UEB_LIST = 69; // Ueberast Liste Weiterschaltung, Uebrsicht/Quittierung
        private const int PEND1 = 71;         // Pendel Liste
        private const int QUIT_PND_LIST = 79; // Pendel Liste Weiterschaltung, Uebrsicht/Quittierung

        // Change here, iDMSpecAdrList in uDMOD2.bas
        private const int SOND_keineBehandlungsnr = 0;
        /// <summary>
        /// Parameter set n has the value n, from 1 to 16, so SOND_Paramtersatz01 to
        /// SOND_Paramtersatz16 cover exactly MAXPARSUBSETS values.
        /// </summary>
        private const int SOND_Paramtersatz01 = 1; // Anwender Namen fuer Parametersaetze
        private const int SOND_Paramtersatz02 = 2;
        private const int SOND_Paramtersatz03 = 3;
        private const int SOND_Paramtersatz04 = 4;
        private const int SOND_Paramtersatz05 = 5;
        private const int SOND_Paramtersatz06 = 6;
        private const int SOND_Paramtersatz07 = 7;
        private const int SOND_Paramtersatz08 = 8;
        private const int SOND_Paramtersatz09 = 9;
        private const int SOND_Paramtersatz10 = 10;
        private const int SOND_Paramtersatz11 = 11;
        private const int SOND_Paramtersatz12 = 12;
        private const int SOND_Paramtersatz13 = 13;
        private const int SOND_Paramtersatz14 = 14;
        private const int SOND_Paramtersatz15 = 15;
        private const int SOND_Paramtersatz16 = 16;

        private const int SOND_SoftwarekonfigAdr = 20;
        /// <summary>
        /// The values from 20 through 34 form an unbroken run, one per constant, from
        /// SOND_SoftwarekonfigAdr to SOND_Softwaredatum.
        /// </summary>
        private const int SOND_Warmstart = 21;
        private const int SOND_Kaltstart = 22;
        private const int SOND_PaßwortMaster = 23;
        private const int SOND_PaßwortSlave = 24;
        private const int SOND_Versions_Darstellung = 25;
        private const int SOND_StartAdresseDM = 26;
        private const int SOND_EndeAdrDM = 27; // Ende des Datenmodell
        private const int SOND_StartAdrDerProjek = 28;
        private const int SOND_EndeAdrDerProjek = 29;
        private const int SOND_Datum = 30;
        private const int SOND_Uhrzeit = 31;
        private const int SOND_ParaSatzUmschaltung = 32;
        private const int SOND_SchutzWarnung = 33;
        private const int SOND_Softwaredatum = 34;

        /// <summary>
        /// These continue the run from 35 to 40. 35 and 37 also fall inside the
        /// ADRTYP_SPEICHERRESET range of 31 to 37.
        /// </summary>
        private const int SOND_QuittBetriebssp = 35;
        private const int SOND_Servicespeicher = 36; // Ggf. mit Hilfe der ServiceInfo-Anzeige zu ermitteln (??)
        private const int SOND_QuittServicesp = 37;
        private const int SOND_Betriebsspeicher = 38;

        private const int SOND_Überwachungsspeicher = 39;
        private const int SOND_QuittÜberwachungs = 40;

        private const int SOND_Störfallspeicher1 = 41; // Störfallliste 1
        /// <summary>
        /// The four list groups follow one formula: entry n of group k (k = 0 to 3) is 41 + 10k +
        /// (n − 1), and the group's acknowledge value is 49 + 10k. For example, Überlast (k = 2)
        /// entry 3 is 41 + 20 + 2 = 63. Value 50 belongs to SOND_Analogkanal, while 60 and 70 have
        /// no name.
        /// </summary>
        private const int SOND_Störfallspeicher2 = 42;
        private const int SOND_Störfallspeicher3 = 43;
        private const int SOND_Störfallspeicher4 = 44;
        private const int SOND_Störfallspeicher5 = 45;
        private const int SOND_Störfallspeicher6 = 46;
        private const int SOND_Störfallspeicher7 = 47;
        private const int SOND_Störfallspeicher8 = 48;

        private const int SOND_QuittStörfallsp = 49;
        private const int SOND_Analogkanal = 50;
        private const int SOND_Erdschlußspeicher1 = 51;
        private const int SOND_Erdschlußspeicher2 = 52;
        private const int SOND_Erdschlußspeicher3 = 53;
        private const int SOND_Erdschlußspeicher4 = 54;
        private const int SOND_Erdschlußspeicher5 = 55;
        private const int SOND_Erdschlußspeicher6 = 56;
        private const int SOND_Erdschlußspeicher7 = 57;
        private const int SOND_Erdschlußspeicher8 = 58;

        private const int SOND_QuittErdschlußsp = 59;
        private const int SOND_Überlastspeicher1 = 61; // Überlastliste 1
        private const int SOND_Überlastspeicher2 = 62;
        private const int SOND_Überlastspeicher3 = 63;
        private const int SOND_Überlastspeicher4 = 64;
        private const int SOND_Überlastspeicher5 = 65;
        private const int SOND_Überlastspeicher6 = 66;
        private const int SOND_Überlastspeicher7 = 67;
        private const int SOND_Überlastspeicher8 = 68;

        private const int SOND_QuittÜberlastsp = 69;
        private const int SOND_Pendelspeicher1 = 71; // Pendellspeicher 1
        private const int SOND_Pendelspeicher2 = 72;
        private const int SOND_Pendelspeicher3 = 73;
        private const int SOND_Pendelspeicher4 = 74;
        private const int SOND_Pendelspeicher5 = 75;
        private const int SOND_Pendelspeicher6 = 76;
        private const int SOND_Pendelspeicher7 = 77;
        private const int SOND_Pendelspeicher8 = 78;

        private const int SOND_QuittPendelsp = 79;
        /// <summary>
        /// These values are 80 to 83, followed by 85. 84 has no name here.
        /// </summary>
        private const int SOND_Impulsadresse100ms = 80;
        private const int SOND_ZustandsadrDE = 81;  //D.E. MsgOut Zustandsadresse des MsgOut-Relais
        private const int SOND_ZustandsadrDA = 82;  //D.A. Contactor Zustandsadresse des Control-Relais
        private const int SOND_ZustandsadrLED = 83; //LED : => z.Z. zusätzliche Zustandsadressen, nicht verwendet
        private const int SOND_TexttabelleAdressen = 85;

        /// <summary>
        /// The values from 90 to 95 run consecutively.
        /// </summary>
        private const int SOND_BetriebstStörfall = 90;
        private const int SOND_BetriebstErdschluß = 91;
        private const int SOND_BetriebstÜberlast = 92;
        private const int SOND_BetriebstPendelv = 93;
        private const int SOND_BetriebstNormal = 94;
        private const int SOND_BetriebstTimer = 95;

        /// <summary>
        /// Values 96 to 102 run consecutively. The low and high halves of each number sit next to
        /// each other: 96/97 and 98/99.
        /// </summary>
        private const int SOND_Bestell_Nrlow = 96;  // für Identifikationszeichen
        private const int SOND_Bestell_Nrhigh = 97;
        private const int SOND_F_Nummer_low = 98;
        private const int SOND_F_Nummer_high = 99;
        private const int SOND_002000Datenmodell = 100;
        private const int SOND_002117WIN_FPCRev = 101;
        private const int SOND_RD_WR_NurSchnittst = 102;

        /// <summary>
        /// 196, 197 and 199 duplicate SOND_DUMPLESEN, SOND_TYPEOFBAY and SOND_MASTERINV above.
        /// </summary>
        private const int SOND_Adresse000000 = 110;
        private const int SOND_ListenauswBlätterfu = 111; //XL
        private const int SOND_Hard_Warmstart = 121; //XL
        private const int SOND_Hard_Kaltstart = 122; //XL
        private const int SOND_Dumpantworttelegr = 196;
        private const int SOND_Schaltfeldtypumsch = 197;
        private const int SOND_Betriebsmittelwahl = 198;
        private const int SOND_dynUnsichtbarkMast = 199;

        /// <summary>
        /// Values 201 to 208 run consecutively, 210 follows, and 300 and 301 start a separate pair.
        /// </summary>
        private const int SOND_KommadrPC = 201;
        private const int SOND_GeräteadrPC = 202;
        private const int SOND_KommadrILSA = 203;
        private const int SOND_GeräteadrILSA = 204;
        private const int SOND_RestartPC_Schnittst = 205;
        private const int SOND_RestartILSASchnitt = 206;
        private const int SOND_Netzstörungszähler = 207;
        private const int SOND_Textversion = 208;
        private const int SOND_BM_NameAnwender = 210;
        private const int SOND_ControlLeererEintr = 300; // Leere Eintraege erlauben
        private const int SOND_ControlKeinBalken = 301;  // Ohne Balkendarstellung im Control Fenster darstellen

        /// <summary>
        /// The five values from 310 to 314 run consecutively.
        /// </summary>
        private const int SOND_BezSS_Abschnitt1 = 310; // Die Schlüsselschalterbezeichnung ist nicht
        private const int SOND_BezSS_Abschnitt2 = 311; // festgelegt. Wir haben z.B. 2 Abschnitte
        private const int SOND_BezeichnungSS1 = 312;
        private const int SOND_BezeichnungSS2 = 313;
        private const int SOND_BezeichnungSS3 = 314;
        
        /// <summary>
        /// Output n of this run has the value 400 + n for n from 1 to 64, so the run spans 401 to
        /// 464. For example, SOND_LogikFktZuordAu25 is 425.
        /// </summary>
        private const int SOND_LogikFktZuordAu1 = 401; // Logik-Funktionszuordnung Ausgang
        private const int SOND_LogikFktZuordAu2 = 402;
        private const int SOND_LogikFktZuordAu3 = 403;
        private const int SOND_LogikFktZuordAu4 = 404;
        private const int SOND_LogikFktZuordAu5 = 405;
        private const int SOND_LogikFktZuordAu6 = 406;
        private const int SOND_LogikFktZuordAu7 = 407;
        private const int SOND_LogikFktZuordAu8 = 408;
        private const int SOND_LogikFktZuordAu9 = 409;
        private const int SOND_LogikFktZuordAu10 = 410;
        private const int SOND_LogikFktZuordAu11 = 411;
        private const int SOND_LogikFktZuordAu12 = 412;
        private const int SOND_LogikFktZuordAu13 = 413;
        private const int SOND_LogikFktZuordAu14 = 414;
        private const int SOND_LogikFktZuordAu15 = 415;
        private const int SOND_LogikFktZuordAu16 = 416;
        private const int SOND_LogikFktZuordAu17 = 417;
        private const int SOND_LogikFktZuordAu18 = 418;
        private const int SOND_LogikFktZuordAu19 = 419;
        private const int SOND_LogikFktZuordAu20 = 420;
        private const int SOND_LogikFktZuordAu21 = 421;
        private const int SOND_LogikFktZuordAu22 = 422;
        private const int SOND_LogikFktZuordAu23 = 423;
        private const int SOND_LogikFktZuordAu24 = 424;
        private const int SOND_LogikFktZuordAu25 = 425;
        private const int SOND_LogikFktZuordAu26 = 426;
        private const int SOND_LogikFktZuordAu27 = 427;
        private const int SOND_LogikFktZuordAu28 = 428;
        private const int SOND_LogikFktZuordAu29 = 429;
        private const int SOND_LogikFktZuordAu30 = 430;
        private const int SOND_LogikFktZuordAu31 = 431;
        private const int SOND_LogikFktZuordAu32 = 432;
        private const int SOND_LogikFktZuordAu33 = 433;
        private const int SOND_LogikFktZuordAu34 = 434;
        private const int SOND_LogikFktZuordAu35 = 435;
        private const int SOND_LogikFktZuordAu36 = 436;
        private const int SOND_LogikFktZuordAu37 = 437;
        private const int SOND_LogikFktZuordAu38 = 438;
        private const int SOND_LogikFktZuordAu39 = 439;
        private const int SOND_LogikFktZuordAu40 = 440;
        private const int SOND_LogikFktZuordAu41 = 441;
        private const int SOND_LogikFktZuordAu42 = 442;
        private const int SOND_LogikFktZuordAu43 = 443;
        private const int SOND_LogikFktZuordAu44 = 444;
        private const int SOND_LogikFktZuordAu45 = 445;
        private const int SOND_LogikFktZuordAu46 = 446;
        private const int SOND_LogikFktZuordAu47 = 447;
        private const int SOND_LogikFktZuordAu48 = 448;
        private const int SOND_LogikFktZuordAu49 = 449;
        private const int SOND_LogikFktZuordAu50 = 450;
        private const int SOND_LogikFktZuordAu51 = 451;
        private const int SOND_LogikFktZuordAu52 = 452;
        private const int SOND_LogikFktZuordAu53 = 453;
        private const int SOND_LogikFktZuordAu54 = 454;
        private const int SOND_LogikFktZuordAu55 = 455;
        private const int SOND_LogikFktZuordAu56 = 456;
        private const int SOND_LogikFktZuordAu57 = 457;
        private const int SOND_LogikFktZuordAu58 = 458;
        private const int SOND_LogikFktZuordAu59 = 459;
        private const int SOND_LogikFktZuordAu60 = 460;
        private const int SOND_LogikFktZuordAu61 = 461;
        private const int SOND_LogikFktZuordAu62 = 462;
        private const int SOND_LogikFktZuordAu63 = 463;
        private const int SOND_LogikFktZuordAu64 = 464;

        /// <summary>
        /// Output n of this run has the value 500 + n for n from 1 to 64, so the run spans 501 to
        /// 564, exactly 100 above the matching SOND_LogikFktZuordAu constant.
        /// </summary>
        private const int SOND_LogikSigZuOrdAu1 = 501;  // Signalzuordnung zu Ausgängen
        private const int SOND_LogikSigZuOrdAu2 = 502;
        private const int SOND_LogikSigZuOrdAu3 = 503;
        private const int SOND_LogikSigZuOrdAu4 = 504;
        private const int SOND_LogikSigZuOrdAu5 = 505;
        private const int SOND_LogikSigZuOrdAu6 = 506;
        private const int SOND_LogikSigZuOrdAu7 = 507;
        private const int SOND_LogikSigZuOrdAu8 = 508;
        private const int SOND_LogikSigZuOrdAu9 = 509;
        private const int SOND_LogikSigZuOrdAu10 = 510;
        private const int SOND_LogikSigZuOrdAu11 = 511;
        private const int SOND_LogikSigZuOrdAu12 = 512;
        private const int SOND_LogikSigZuOrdAu13 = 513;
        private const int SOND_LogikSigZuOrdAu14 = 514;
        private const int SOND_LogikSigZuOrdAu15 = 515;
        private const int SOND_LogikSigZuOrdAu16 = 516;
        private const int SOND_LogikSigZuOrdAu17 = 517;
        private const int SOND_LogikSigZuOrdAu18 = 518;
        private const int SOND_LogikSigZuOrdAu19 = 519;
        private const int SOND_LogikSigZuOrdAu20 = 520;
        private const int SOND_LogikSigZuOrdAu21 = 521;
        private const int SOND_LogikSigZuOrdAu22 = 522;
        private const int SOND_LogikSigZuOrdAu23 = 523;
        private const int SOND_LogikSigZuOrdAu24 = 524;
        private const int SOND_LogikSigZuOrdAu25 = 525;
        private const int SOND_LogikSigZuOrdAu26 = 526;
        private const int SOND_LogikSigZuOrdAu27 = 527;
        private const int SOND_LogikSigZuOrdAu28 = 528;
        private const int SOND_LogikSigZuOrdAu29 = 529;
        private const int SOND_LogikSigZuOrdAu30 = 530;
        private const int SOND_LogikSigZuOrdAu31 = 531;
        private const int SOND_LogikSigZuOrdAu32 = 532;
        private const int SOND_LogikSigZuOrdAu33 = 533;
        private const int SOND_LogikSigZuOrdAu34 = 534;
        private const int SOND_LogikSigZuOrdAu35 = 535;
        private const int SOND_LogikSigZuOrdAu36 = 536;
        private const int SOND_LogikSigZuOrdAu37 = 537;
        private const int SOND_LogikSigZuOrdAu38 = 538;
        private const int SOND_LogikSigZuOrdAu39 = 539;
        private const int SOND_LogikSigZuOrdAu40 = 540;
        private const int SOND_LogikSigZuOrdAu41 = 541;
        private const int SOND_LogikSigZuOrdAu42 = 542;
        private const int SOND_LogikSigZuOrdAu43 = 543;
        private const int SOND_LogikSigZuOrdAu44 = 544;
        private const int SOND_LogikSigZuOrdAu45 = 545;
        private const int SOND_LogikSigZuOrdAu46 = 546;
        private const int SOND_LogikSigZuOrdAu47 = 547;
        private const int SOND_LogikSigZuOrdAu48 = 548;
        private const int SOND_LogikSigZuOrdAu49 = 549;
        private const int SOND_LogikSigZuOrdAu50 = 550;
        private const int SOND_LogikSigZuOrdAu51 = 551;
        private const int SOND_LogikSigZuOrdAu52 = 552;
        private const int SOND_LogikSigZuOrdAu53 = 553;
        private const int SOND_LogikSigZuOrdAu54 = 554;
        private const int SOND_LogikSigZuOrdAu55 = 555;
        private const int SOND_LogikSigZuOrdAu56 = 556;
        private const int SOND_LogikSigZuOrdAu57 = 557;
        private const int SOND_LogikSigZuOrdAu58 = 558;
        private const int SOND_LogikSigZuOrdAu59 = 559;
        private const int SOND_LogikSigZuOrdAu60 = 560;
        private const int SOND_LogikSigZuOrdAu61 = 561;
        private const int SOND_LogikSigZuOrdAu62 = 562;
        private const int SOND_LogikSigZuOrdAu63 = 563;
        private const int SOND_LogikSigZuOrdAu64 = 564;

        /// <summary>
        /// Input n has the value 600 + n for n from 1 to 8, so the run spans 601 to 608.
        /// </summary>
        private const int SOND_LogikStEinGiffA1 = 601; // Logik-Status-Eingaenge fuer GifA
        private const int SOND_LogikStEinGiffA2 = 602;
        private const int SOND_LogikStEinGiffA3 = 603;
        private const int SOND_LogikStEinGiffA4 = 604;
        private const int SOND_LogikStEinGiffA5 = 605;
        private const int SOND_LogikStEinGiffA6 = 606;
        private const int SOND_LogikStEinGiffA7 = 607;
        private const int SOND_LogikStEinGiffA8 = 608;
        // added for P20 IP4 Address
        private const int SOND_IP_Adresse1Byte = 700;  // Changed for Dynamische IP
        private const int SOND_IP_Adresse2Byte = 700;
        private const int SOND_IP_Adresse3Byte = 700;
        private const int SOND_IP_Adresse4Byte = 700;
        private const int SOND_DisPDISxModOper = 701;  // For P20 Display Mode of Overvoltage Modes

        // Defines aus Control
        // Note: Some of these are the same as in CDPXParConst,
        //       and the same as in the servers DModule XML
        public const string cstrControl = "Ctrl";
        /// <summary>
        /// These are public const strings, so their text is compiled into callers. Ordinary
        /// equality is case-sensitive, so "ctrl" would not equal cstrControl.
        /// </summary>
        public const string cstrProtection = "Prot";
        public const string cstrSystem = "System";

        // Officially, these are considered different comms, but their dimensions are the same
        public const string cstrComm1 = "COMM1";
        /// <summary>
        /// The three COMM names differ only in their final digit, from 1 to 3.
        /// </summary>
        public const string cstrComm2 = "COMM2";
        public const string cstrComm3 = "COMM3";

        public const string cstrPC = "PC"; // was 'cstrRS232'
        public const string cstrIEC = "IEC";
        public const string cstrIrigb = "IRIGB";
        public const string cstrCyberSec = "CS";
        public const string cstrASC = "ASC";
        public const string cstrLogic = "LOGIC";
        public const string cstrFtRc = "FT_RC";
        public const string cstrFtDa = "FT_DA";
        public const string cstrMtRc = "MT_RC";
        public const string cstrMain = "MAIN";
        public const string cstrDevice = "DVICE"; // Same full name as CDPXParConst, inconsistent Server (GISA_TBG)

        // Special Object STRings
        public const string CSO_strNotAssigned = "Not Assigned";

        // Logins (-> AR/DA_CONFIG?)
        private const string CSO_strSystemLogin = "SYST.Login";

        // Configs
        private const string CSO_strSystemConfig = "SYST.Config";
        /// <summary>
        /// Every dotted CSO_ string begins with SYST, PROT, CTRL or USER followed by a dot.
        /// Splitting at the first dot therefore gives one of these four prefixes.
        /// </summary>
        private const string CSO_strSystemCmd = "SYST.Command";

        // A few commands/buttons are given their own object in DA
        // AR put many of them in Comm.Config obj
        private const string CSO_strProtectionConfig = "PROT.Config";
        private const string CSO_strProtectionCmd = "PROT.Command";

        // Settings and Objects (global objects limited to 32 instances) 

        //
        // AR Object Ranges for these strings
        //
        private const string CSO_strProtectionParam = "PROT.Parameter";
        private const string CSO_strProtectionMetering = "PROT.Metering";

        //
        // AR Object Ranges for these strings
        //
        private const string CSO_strControlConfig = "CTRL.Config";
        private const string CSO_strControlCmd = "CTRL.Command";
        private const string CSO_strControlParam = "CTRL.Parameter";

        // Only in DA today
        private const string CSO_strDefault = "SYST.Default";
        private const string CSO_strSystemHMI = "SYST.HMI";

        //
        // AR Object Ranges for these strings
        //
        // Only in DA today
        private const string CSO_strSystemWebPage = "SYST.WebPage";

        private const string CSO_strSystemCommEthernet = "SYST.CommEthern";
        private const string CSO_strSystemCommSerial = "SYST.CommSerial";

        // Only in DA today
        private const string CSO_strSystemHMICommand = "SYST.HMICmd";
        // Only in AR today
        private const string CSO_strSystemListTransfer = "SYST.ListTransfer";

        // user defined
        private const string CSO_strUserCfgObject1 = "USER.CfgObject1";
        /// <summary>
        /// The five user object names differ only in their final digit, from 1 to 5.
        /// </summary>
        private const string CSO_strUserCfgObject2 = "USER.CfgObject2";
        private const string CSO_strUserCfgObject3 = "USER.CfgObject3";
        private const string CSO_strUserCfgObject4 = "USER.CfgObject4";
        private const string CSO_strUserCfgObject5 = "USER.CfgObject5";

        // Control Access Actions
        private const string CSAN_strTlgrReadParam = "TlgrReadParam";
        /// <summary>
        /// Each Tlgr action name starts with "Tlgr", so a prefix test picks out this group from the
        /// HMI names below.
        /// </summary>
        private const string CSAN_strTlgrWriteBinParam = "TlgrWriteBinParam";
        private const string CSAN_strTlgrWriteAnaParam = "TlgrWriteAnaParam";
        private const string CSAN_strTlgrGenCmd = "TlgrGenCmd";
        private const string CSAN_strTlgrFile = "TlgrFile";
        private const string CSAN_strTlgrWriteTextParam = "TlgrWriteTextParam";

        // HMI Actions
        private const string CSAN_strHMISelectBayKey = "HMISelectBayKey";
        /// <summary>
        /// Each of these HMI action names starts with "HMI".
        /// </summary>
        private const string CSAN_strHMISelectSignalKey = "HMISelectSignalKey";
        private const string CSAN_strHMIClearSignalKey = "HMIClearSignalKey";
        private const string CSAN_strHMIReadKey = "HMIReadKey";
        private const string CSAN_strHMIClearKey = "HMIClearKey";
        private const string CSAN_strHMIPageKey = "HMIPageKey";
        private const string CSAN_strHMIUpKey = "HMIUpKey";
        private const string CSAN_strHMIDownKey = "HMIDownKey";
        private const string CSAN_strHMILeftKey = "HMILeftKey";
        private const string CSAN_strHMIRightKey = "HMIRightKey";
        private const string CSAN_strHMIEnterKey = "HMIEnterKey";
        private const string CSAN_strHMILclRmtKey = "HMILclRmtKey";
        private const string CSAN_strHMIOpenKey = "HMIOpenKey";
        private const string CSAN_strHMICloseKey = "HMICloseKey";
        private const string CSAN_strHMIToggleMPAText = "HMIToggleMPAText";

        private const string CSA_strRead = "CSARead";
        /// <summary>
        /// Every CSA_ value starts with "CSA", which separates these access rights from the CSAN_
        /// action names by prefix.
        /// </summary>
        private const string CSA_strWrite = "CSAWrite";
        private const string CSA_strView = "CSAView";
        private const string CSA_strOperate = "CSAOperate";
        private const string CSA_strUpload = "CSAUpload";
        private const string CSA_strDownload = "CSADownload";
        private const string CSA_strDelete = "CSADelete";
        private const string CSA_strFileMngt = "CSAFileMngt";

        //AR Platform Rel. 3.0 and 3.1
        //  <string SI="69">Get Protura Identification from CU</string>
        //  <string SI="70">Get Protura Identification from FCB</string>
        private const string CSAN_strTimeSynch = "TimeSynch";
        /// <summary>
        /// These names have no shared prefix. Unlike the groups above, they cannot be picked out by
        /// a starts-with test.
        /// </summary>
        private const string CSAN_strGeneralInterrogtn = "GeneralInterrogtn";
        private const string CSAN_strMeasurements1 = "Measurements1";
        private const string CSAN_strMeasurements2 = "Measurements2";
        private const string CSAN_strActivateSubset = "ActivateSubset";
        private const string CSAN_strActivateSubset1 = "ActivateSubset1";
        private const string CSAN_strActivateSubset2 = "ActivateSubset2";
        private const string CSAN_strActivateSubset3 = "ActivateSubset3";
        private const string CSAN_strActivateSubset4 = "ActivateSubset4";
        private const string CSAN_strReadDump = "ReadDump";
        private const string CSAN_strUploadFile = "UploadFile";
        private const string CSAN_strDownloadFile = "DownloadFile";
        private const string CSAN_strDeleteFile = "DeleteFile";
        // 65 does not exist in Protura, but masks generic one
        private const string CSAN_strSetFileTransferMode = "HMIClearReadKey";
        /// <summary>
        /// IdentRequestCU and IdentRequestFCB differ only in their suffix, as do ChangePassw1 to
        /// ChangePassw4.
        /// </summary>
        private const string CSAN_strIdentRequestCU = "IdentRequestCU";
        private const string CSAN_strIdentRequestFCB = "IdentRequestFCB";
        private const string CSAN_strReadoutFault = "ReadoutFault";
        private const string CSAN_strReadoutFaultAck = "ReadoutFaultAck";
        private const string CSAN_strChangePassw1 = "ChangePassw1";
        private const string CSAN_strChangePassw2 = "ChangePassw2";
        private const string CSAN_strChangePassw3 = "ChangePassw3";
        private const string CSAN_strChangePassw4 = "ChangePassw4";
        // Rel. 3.1
        private const string CSAN_strHMIFctnKey1 = "HMIFunctionKey1";
        /// <summary>
        /// The six function-key names differ only in their final digit, from 1 to 6.
        /// </summary>
        private const string CSAN_strHMIFctnKey2 = "HMIFunctionKey2";
        private const string CSAN_strHMIFctnKey3 = "HMIFunctionKey3";
        private const string CSAN_strHMIFctnKey4 = "HMIFunctionKey4";
        private const string CSAN_strHMIFctnKey5 = "HMIFunctionKey5";
        private const string CSAN_strHMIFctnKey6 = "HMIFunctionKey6";

        /// <summary>
        /// Both flags are set only from the constructor's arguments. They are not readonly, so
        /// other members of the class can still change them later.
        /// </summary>
        private bool m_bAssignCSDeclarations;
        private bool m_bAllowFreeDModName;

        /// <summary>
        /// Null after construction. Code has to create the list before adding any entry, or the Add
        /// call throws NullReferenceException.
        /// </summary>
        private List<TDModFileTables> m_LDModFileContent;
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/constructor/*'/>
        public dataModel(bool assignCSDeclarations, bool allowFreeDModName)
        {
            // Only the two flags are stored here; no table, list or string is created. A new
            // instance therefore holds no data-model content until other members of the class load
            // it.
            m_bAssignCSDeclarations = assignCSDeclarations;
            m_bAllowFreeDModName = allowFreeDModName;
        }
        /// <include file='doc/dataModel.xml' path='docs/members[@name="dataModel"]/Dispose/*'/>
        public void Dispose()
        {
            try
            {
            }
            finally
            {
            }
        }
    }
}
