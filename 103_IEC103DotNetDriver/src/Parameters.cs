namespace IEC103DotNetDriver
{
    /// <summary>
    /// Shared protocol constants for the driver; the values must stay identical to those used by
    /// the device libraries and data model files, since they are compared against raw codes read
    /// from them.
    /// </summary>
    public class Parameters
    {
        /// <summary>
        /// résidence du template de nom pour chercher la dll de l'appareil
        /// </summary>
        public const string szRESDLLTEMPLATE = "S&R-103.{0}.dll";

        /// <summary>
        /// résidence de la langue anglaise des ressources de la dll
        /// </summary>
        public const string szRESENGLISH = "English";

        /// <summary>
        /// résidence de la langue allemande des ressources de la dll
        /// </summary>
        public const string szRESDEUTSCH = "Deutsch";

        /// <summary>
        /// définition du fabriquant de l'equipement LANNEREL
        /// </summary>
        public const string szHERSTELLER_LANNEREL = "LANNEREL";

        /// <summary>
        /// définition du fabriquant de l'equipement GALROTEC
        /// </summary>
        public const string szHERSTELLER_GALROTEC = "GALROTEC";

        /// <summary>
        /// définition du fabriquant de l'equipement GALROTEC_D (NMPS)
        /// </summary>
        public const string szHERSTELLER_GALROTEC_D = "GALROTEC D";

        /// <summary>
        /// définition du fabriquant de l'equipement MELROVEX
        /// </summary>
        public const string szHERSTELLER_MELROVEX = "MELROVEX";

        /// <summary>
        /// définition du fabriquant de l'equipement MELROVEX_D (NMPS)
        /// </summary>
        public const string szHERSTELLER_MELROVEX_D = "MELROVEX D";

        /// <summary>
        /// définition du fabriquant de l'equipement SE
        /// </summary>
        public const string szHERSTELLER_SE = "SE";

        /// <summary>
        /// définition du fabriquant de l'equipement SE_D (NMPS)
        /// </summary>
        public const string szHERSTELLER_SE_D = "SE D";

        /// <summary>
        /// définition du fabriquant de l'equipement SE (Zallanex Electric Energy)
        /// </summary>
        public const string szHERSTELLER_SE_LONG = "Zallanex Electric Energy";

        /// <summary>
        /// Class name for devices
        /// </summary>
        public const string szDEVICECATEGORY = "FennoZa";

        /// <summary>
        /// Text Version im Datenmodell
        /// </summary>
        public const ushort wXY_DMTEXTVERSION = 0x0279;
        /// <summary>
        /// MPA der Liste der ferneinstellbaren MPs (Uberwachungsmeldungen)
        /// </summary>
        public const ushort wXY_MONITORINGMEM = 0x0301;
        /// <summary>
        /// MPA der Liste der Freigaben für Erdschlussüberwachung
        /// </summary>
        public const ushort wXY_GROUNDFAULTMEM = 0x0464;
        /// <summary>
        /// MPA der Liste der Freigaben für Überlastüberwachung
        /// </summary>
        public const ushort wXY_OVERLOADMEM = 0x0465;

        /// <summary>
        /// be aware should by consistent with former NMPS dll's
        /// </summary>
        public const ushort DPTYP_UNDEF = 0;
        /// <summary>
        /// Data point type codes; DPTYP_UNDEF above is 0, so an unset type reads as undefined.
        /// </summary>
        public const ushort DPTYP_ANALOG = 1;
        public const ushort DPTYP_AUSWAHLTAB = 2;
        public const ushort DPTYP_KONFIGTAB = 3;
        public const ushort DPTYP_MAUSN = 4;
        public const ushort DPTYP_LOGIK = 5;
        public const ushort DPTYP_EMW_A = 6;
        public const ushort DPTYP_EMW_T = 7;
        public const ushort DPTYP_RESET = 8;
        public const ushort DPTYP_DNP = 9;
        public const ushort DPTYP_BITSTREAM = 10;
        public const ushort DPTYP_TEXT = 11;

        //Typen von MPAs mit unterschiedlicher Länge (im DM)
        public const ushort MPATYP_UNDEF = 0;
        /// <summary>
        /// MPA type codes are single bits (1, 2, 4, 8 up to 0x80) so several can be combined in one
        /// mask; a new type needs the next free bit.
        /// </summary>
        public const ushort MPATYP_WORD = 1;
        public const ushort MPATYP_INT = 2;
        public const ushort MPATYP_DWORD = 4;
        public const ushort MPATYP_KONFIG = 8;
        public const ushort MPATYP_LOGIK = 0x10;
        public const ushort MPATYP_MAUSN = 0x20;
        public const ushort MPATYP_DNP = 0x40;
        public const ushort MPATYP_TEXT = 0x80;

        //Sonderwerte von Messgroessen im DM (auch ohne Gerät !)
        public const ushort MPA_NOTMEASURED = 0xC001;
        public const ushort MPA_OVERFLOW = 0xC002;
        public const ushort MPA_BLOCKED = 0xFFFF;

        //TextTabellen Identifier im DM
        public const ushort TEXTTAB_AUS = 0x0001;
        public const ushort TEXTTAB_EIN = 0x0002;

        //MMI-Texte im DM
        public const ushort MMITEXT_UNDEF = 0;
        public const ushort MMITEXT_BLOCKED = 1;
        public const ushort MMITEXT_NOTMEASURED = 2;
        public const ushort MMITEXT_OVERFLOW = 3;
        public const ushort MMITEXT_START = 4;
        public const ushort MMITEXT_END = 5;
        public const ushort MMITEXT_TIME = 6;
        public const ushort MMITEXT_YES = 7;
        public const ushort MMITEXT_NO = 8;
        public const ushort MMITEXT_FIRST = 9;
        public const ushort MMITEXT_ACTIVE = 10;
        public const ushort MMITEXT_CANCEL = 11;
        public const ushort MMITEXT_NUMBER = 12;
        public const ushort MMITEXT_EVENT = 13;
        public const ushort MMITEXT_MAXVALUE = 14;
        public const ushort MMITEXT_DNPCLASSNONE = 34;
        public const ushort MMITEXT_DNPCLASS0 = 35;
        public const ushort MMITEXT_DNPCLASS1 = 36;
        public const ushort MMITEXT_DNPCLASS2 = 37;
        public const ushort MMITEXT_DNPCLASS3 = 38;
        public const ushort MMITEXT_NOT = 41;
        public const ushort MMITEXT_OR = 42;
        public const ushort MMITEXT_ORNOT = 43;
        public const ushort MMITEXT_AND = 44;
        public const ushort MMITEXT_ANDNOT = 45;

        //Operatoren der Logik
        public const byte OP_UNDEF = 0x01;
        public const byte OP_OR = 0x02;
        public const byte OP_AND = 0x04;
        public const byte OP_LB = 0x08;
        public const byte OP_RB = 0x10;
        public const byte OP_NOT = 0x20;
        public const byte OP_ORNOT = 0x40;
        public const byte OP_ANDNOT = 0x80;
        /// <summary>
        /// The DNP class codes reuse the operator bits (0x08 equals OP_LB, 0x20 equals OP_NOT), so
        /// a byte can only be decoded once the context tells whether it is a DNP entry or a logic
        /// term.
        /// </summary>
        public const byte OP_CLASSNONE = 0x08; /*  DNP-3.0 only  */
        public const byte OP_CLASS0 = 0x20; /*  DNP-3.0 only  */
        public const byte OP_CLASS1 = 0x02; /*  DNP-3.0 only  */
        public const byte OP_CLASS2 = 0x40; /*  DNP-3.0 only  */
        public const byte OP_CLASS3 = 0x04; /*  DNP-3.0 only  */

        /// <summary>
        /// supported MENUs
        /// </summary>
        public const ushort MENUID_NOID = 0;
        public const ushort MENUID_PARAMETER = 100;
        /// <summary>
        /// Parameter set menus are numbered consecutively from 101, so set n (1 to 8) has the id
        /// 100 + n.
        /// </summary>
        public const ushort MENUID_PS1 = 101;
        public const ushort MENUID_PS2 = 102;
        public const ushort MENUID_PS3 = 103;
        public const ushort MENUID_PS4 = 104;
        public const ushort MENUID_PS5 = 105;
        public const ushort MENUID_PS6 = 106;
        public const ushort MENUID_PS7 = 107;
        public const ushort MENUID_PS8 = 108;
        public const ushort MENUID_KENNWERTE = 121;
        public const ushort MENUID_KONFIGPARAMETER = 125;
        public const ushort MENUID_FKTPARAMETER = 132;
        public const ushort MENUID_GLOBAL = 133;
        public const ushort MENUID_HAUPTFKT = 134;
        public const ushort MENUID_BETRIEB = 200;
        public const ushort MENUID_EREIGNISSE = 300;
        public const ushort MENUID_EREIGNISZAEHLER = 320;

        /// <summary>
        /// special addresses
        /// </summary>
        public const ushort SOND_NONE = 0;
        public const ushort SOND_SWKONFIG = 20;
        public const ushort SOND_MMIPWD1 = 23;
        public const ushort SOND_MMIPWD2 = 24;
        public const ushort SOND_DATE = 30;
        public const ushort SOND_TIME = 31;
        public const ushort SOND_DATE_SOFTWARE = 34;
        public const ushort SOND_AKANAL = 50;
        /// <summary>
        /// Order number part 1 sits at the higher address (97) and part 2 at the lower (96); the
        /// pairing goes by name, not by address order.
        /// </summary>
        public const ushort SOND_BESTELLNR_1 = 97;
        public const ushort SOND_BESTELLNR_2 = 96;
        public const ushort SOND_FNR_1 = 98;
        public const ushort SOND_FNR_2 = 99;
        public const ushort SOND_DUMPLESEN = 196;
        public const ushort SOND_TYPEOFBAY = 197;
        public const ushort SOND_MASTERINV = 199;
        /// <summary>
        /// The four IP address octets occupy consecutive addresses 700 to 703.
        /// </summary>
        public const ushort SOND_IPADR_1 = 700;
        public const ushort SOND_IPADR_2 = 701;
        public const ushort SOND_IPADR_3 = 702;
        public const ushort SOND_IPADR_4 = 703;
        public const ushort SOND_P20_DEVTYP_1 = 801;
        public const ushort SOND_P20_DEVTYP_2 = 802;
        public const ushort SOND_P20_DEVTYP_3 = 803;
        public const ushort SOND_P20_FREF_1 = 804;
        public const ushort SOND_P20_FREF_2 = 805;
        public const ushort SOND_P20_SWVERSION = 806;

        /// <summary>
        /// OK
        /// </summary>
        public const int IEC103_OK = 0;
        /// <summary>
        /// ERROR: instance not initialized
        /// </summary>
        public const int IEC103_ERR_NOT_INITIALIZED = -1;
        /// <summary>
        /// ERROR: invalid file id
        /// </summary>
        public const int IEC103_ERR_INVALID_FILE_ID = -2;
        /// <summary>
        /// ERROR: invalid input parameter
        /// </summary>
        public const int IEC103_ERR_INVALID_PARAMETER = -3;
        /// <summary>
        /// ERROR: invalid group id
        /// </summary>
        public const int IEC103_ERR_INVALID_GROUP_ID = -4;
        /// <summary>
        /// ERROR: invalid setting index
        /// </summary>
        public const int IEC103_ERR_INVALID_SETTING_IDX = -5;
        /// <summary>
        /// ERROR: requested coordinates does not exist
        /// </summary>
        public const int IEC103_ERR_INVALID_COORDINATES = -6;
        /// <summary>
        /// ERROR: connection of this connection type is not implemented
        /// </summary>
        public const int IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE = -7;
        /// <summary>
        /// ERROR: no or insufficient data to do the requested operation
        /// </summary>
        public const int IEC103_ERR_NO_DATA = -8;
        /// <summary>
        /// ERROR: requested data not available
        /// </summary>
        public const int IEC103_ERR_NOT_AVAILABLE = -9;
        /// <summary>
        /// ERROR: integrity check for block of configuration (\ref TConfigBlockToCheck) failed
        /// </summary>
        public const int IEC103_ERR_BTC_CHECK_FAILED = -10;
        /// <summary>
        /// ERROR: something is wrong with the file
        /// </summary>
        public const int IEC103_ERR_INVALID_FILE = -11;
        /// <summary>
        /// ERROR: the entity in file does not fit to the connected entity
        /// </summary>
        public const int IEC103_ERR_DEVICE_MISMATCH = -12;
        /// <summary>
        /// ERROR: no active connection to any entity
        /// </summary>
        public const int IEC103_ERR_NO_CONNECTION = -13;
        /// <summary>
        /// ERROR: the requested cell is currently in use
        /// </summary>
        public const int IEC103_ERR_CELL_IN_USE = -14;
        /// <summary>
        /// ERROR: other error
        /// </summary>
        public const int IEC103_ERR_OTHER_ERROR = -100;

        /// <summary>
        /// Map file error: the wrong language has been chosen when reading map file
        /// </summary>
        public const int IEC103_ERR_DM_WRONG_LANGUAGE = -200;
        /// <summary>
        /// Map file error: the chosen map file does not exist
        /// </summary>
        public const int IEC103_ERR_DM_DOES_NOT_EXIST = -201;

        /// <summary>
        /// regional language selector for language specific functions
        /// </summary>
        public const int IEC103_REGIONAL_LANG = 0;
        /// <summary>
        /// reference language (english) selector for language specific functions
        /// </summary>
        public const int IEC103_REFERENCE_LANG = 1;
        /// <summary>
        /// default language selector for language specific functions
        /// </summary>
        public const int IEC103_DEFAULT_LANG = -1;

        /// <summary>
        /// Fixed text lengths here size the buffers exchanged with the device library; changing one
        /// alters how those buffers are laid out.
        /// </summary>
        public const int IEC103_NAME_LEN = 20;

        public const int IEC103_SETTING_VALUE_STRUCT_DPTEXT_LENGTH = 256;

        ///<summary>
        // These indices are necessary so that the Group Selector Switch parameters behave as one setting when transferring in S1 Studio.
        // This group shift is used to distinguish the individual group Glp Selector Parameters (5501,5511,...) so e.g. parameter 5501 for configuration 1 gets the group 0 + 100.000 and 5511 actually Group 1 + 100.000 if necessary there can be any shift value ...
        ///</summary>
        public const uint INNER_GROUP_SHIFT = 100000;
        /// <summary>
        /// Table identifiers; IDMPA, IDTEXTTAB, IDMENU and IDMMITEXT carry the same numbers as
        /// TABID_MPDESCR, TABID_MPTEXTREC, TABID_MPMENU and TABID_MMITEXT below.
        /// </summary>
        public const int INFOMAX = 4;
        public const int IDMPA = 10;
        public const int IDTEXTTAB = 20;
        public const int IDMENU = 40;
        public const int IDMMITEXT = 120;

        /// <summary>
        /// IP-Address default message
        /// </summary>
        public static string szIPDEFAULT = "0.0.0.0";

        /// <summary>
        /// These limits are static and writable rather than const, so any code can change them at
        /// run time and callers read the current value each time.
        /// </summary>
        public static int ADRLEN = 4;
        public static int BUFLEN = 512;
        public static int SHORTBUFLEN = 32;
        public static int FILENAMELEN = 256;
        /// <summary>
        /// 261 is one more than FILENAME_MAX (260), leaving room for a terminating character.
        /// </summary>
        public static int PATHNAMELEN = 261;
        public static int NAMELEN = 9;
        public static int MINGERADR = 0;
        /// <summary>
        /// Valid device addresses run from 0 to 254 inclusive.
        /// </summary>
        public static int MAXGERADR = 254;
        public static int MINPORT = 0;
        public static int MAXPORT = 30000;
        public static int MINVOBADR = 0;
        public static int MAXVOBADR = 255;
        public static int TEXTLEN = 256;

        public static int MAXIP = 10;

        /// <summary>
        /// default value szHERSTELLER
        /// </summary>
        public static string szHERSTELLER_GERAET = "FennoZa";


        /// <summary>
        /// residence of the allowed parameter used in parameter protection
        /// </summary>
        public static string szPARPROT = "parprot.txt";

        /// <summary>
        /// residence of the allowed parameter used in MCL Controller
        /// </summary>
        public static string szMCLPROT = "mclprot.txt";

        /// <summary>
        /// residence of the ADRTEXTLEN CHARACTER
        /// </summary>
        public static int ADRTEXTLEN = 20;

        /// <summary>
        /// residence of the FKTGRPTEXTLEN CHARACTER
        /// </summary>
        public static int FKTGRPTEXTLEN = 5;

        /// <summary>
        /// residence of the EINHEITTEXTLEN CHARACTER
        /// </summary>
        public static int EINHEITTEXTLEN = 10;

        /// <summary>
        /// residence of the TABTEXTLEN CHARACTER
        /// </summary>
        public static int TABTEXTLEN = 20;

        /// <summary>
        /// residence of the TEXTMPLEN CHARACTER
        /// </summary>
        public static int TEXTMPLEN = 20;

        /// <summary>
        /// suggested text length of MENU-points
        /// </summary>
        public static int MENUETEXTLEN = 20;

        /// <summary>
        /// suggested text length of MENU-points
        /// </summary>
        public static int MENUEKURZTEXTLEN = 20;

        /// <summary>
        /// residence of the MMITEXTLEN CHARACTERS
        /// </summary>
        public static int MMITEXTLEN = 20;

        /// <summary>
        /// "Aenderungskennung" im Datenmodell
        /// </summary>
        public static int AENDERUNGSFLAG = 169;

        /// <summary>
        /// maximale Anzahl der Parametersaetze
        /// </summary>
        public static int MAXPARSUBSETS = 16;

        /// <summary>
        /// Sprachen der Texte im Datenmodell
        /// </summary>
        public static ushort DMTEXT_ENGLISCH = 0;
        /// <summary>
        /// Data model text language selectors: 0 selects English and 1 selects German.
        /// </summary>
        public static ushort DMTEXT_DEUTSCH = 1;

        /// <summary>
        /// country code for chinese
        /// </summary>
        public static string szCntryCodeChinese = "086";

        /// <summary>
        /// Revisionen von Datenmodell und Parameterdatei
        /// </summary>
        public static int DMODREV = 2;
        public static int PARDATREV_10 = 10;
        public static int PARDATREV_11 = 11;

        /// <summary>
        /// product ranges of the devices
        /// </summary>
        public static int PRODUCTRANGE_UNKNOWN = 0;
        /// <summary>
        /// PRODUCTRANGE_UNKNOWN is 0, so a range that was never set reads as unknown.
        /// </summary>
        public static int PRODUCTRANGE_PG89_8BIT = 1;
        public static int PRODUCTRANGE_PG89 = 2;
        public static int PRODUCTRANGE_PG88 = 3;
        public static int PRODUCTRANGE_P20 = 4;
        public static int PRODUCTRANGE_P30 = 5;

        public static int XY_FREIGABE = 0x030A;
        public static int XY_OHNEFKT1 = 0x3C00;
        public static int XY_OHNEFKT2 = 0x3D00;

        /// <summary>
        /// Datenpunkt ist Einzelmeßwert
        /// </summary>
        public const ushort DATENART1000 = 1000;

        /// <summary>
        /// Datenpunkt ist MULTI-Einzelmeßwert
        /// </summary>
        public const ushort DATENART2000 = 2000;

        /// <summary>
        /// Datenpunkt ist Einzelmeßwert
        /// </summary>
        public const ushort DATENART2 = 2;

        /// <summary>
        /// Datenpunkt ist User-Text
        /// </summary>
        public const ushort DATENART5 = 5;

        /// <summary>
        /// Datenpunkt ist Einstellung / Auswahl (ACT konfigurierbar)
        /// </summary>
        public const ushort DATENART100 = 100;

        /// <summary>
        /// Datenpunkt ist Konfiguration 
        /// </summary>
        public const ushort DATENART200 = 200;

        /// <summary>
        /// Werte, die nicht oder nur teilweise nullwertunterdrückt übertragen werden können || Z.B. Messwerte bis zu 95 Dez.Stellen ist möglich zwischen den Messgeräten
        /// also alle Daten die als Input manipuliert werden führen zu einem Projektsaufwand.
        /// </summary>
        public const double SKAL_FAKTOR = 10000.0f;

        /// <summary>
        /// Telegramm "not measured"
        /// </summary>
        public const ushort TLGR_NOTMEASURED = 32767;

        public const byte TABID_MPDESCR = 10;
        public const byte TABID_MPTEXTREC = 20;
        public const byte TABID_MPKONFIG = 30;
        public const byte TABID_MPMENU = 40;
        public const byte TABID_MPINDEX = 50;
        public const byte TABID_AEGGA = 60;
        public const byte TABID_VDEWGA = 70;
        public const byte TABID_MPQUIT = 80;
        public const byte TABID_BITLEISTE = 90;
        public const byte TABID_MWLIST = 100;
        public const byte TABID_SCHUTZWARNUNG = 110;
        public const byte TABID_MMITEXT = 120;

        /// <summary>
        /// Flags for Memory Parameters
        /// </summary>
        public const ushort FLG_KALTSTART = 0x00001;
        public const ushort FLG_WARMSTART = 0x00002;
        public const ushort FLG_ONLINE = 0x00004;
        public const ushort FLG_BLOCKED = 0x00010;
        public const ushort FLG_SERVICEINFO = 0x00040;
        public const ushort FLG_EINZELSENDBAR = 0x00080;
        public const ushort FLG_EQUIT = 0x00100;
        public const ushort FLG_KOMMEND = 0x00200;
        public const ushort FLG_GEHEND = 0x00400;
        public const ushort FLG_CHECKSUM = 0x00800;

        /// <summary>
        /// KF1HI flags are tested against the high word of the first configuration field and KF1LO
        /// flags against its low word, so the same bit value means different things in each.
        /// </summary>
        public const ushort KF1HI_OVERFLOW = 512; /*  multimeter only  */
        public const ushort KF1HI_NOTMEASURED = 1024; /*  multimeter only  */
        public const ushort KF1HI_INVISIBLE = 4096; /*  invisible parameter  */

        public const ushort KF1LO_EINSCH = 2;
        public const ushort KF1LO_DATE = 64;
        public const ushort KF1LO_STATIONADRPC = 128;
        public const ushort KF1LO_DEVICEADRPC = 256;
        public const ushort KF1LO_BAUDRATEPC = 512;

        public const ushort KF1LO_NETFREQ = 8192;

        /// <summary>
        /// KF2HI flags apply to the high word of the second configuration field.
        /// </summary>
        public const ushort KF2HI_STATIONADRILSA = 1;
        public const ushort KF2HI_DEVICEADRILSA = 2;
        public const ushort KF2HI_BAUDRATEILSA = 32768;

        /// <summary>
        /// Flags for Attribut Write
        /// </summary>
        public const int ATTRW_READONLY = 0x0001;
        public const int ATTRW_WRITEONLY = 0x0002;
        public const int ATTRW_PASSWORT = 0x0008;
        public const int ATTRW_READONLYFPC = 0x8000;

        /** Steuerflag, zum übergeben des Secp Steuersatzes. Pro Objekt ein Bit. */
        public const byte CONTROLFLAG = 0x01;

        /** Adr. Typ für den Speicher Reset */
        public const ushort ADRTYP_SPEICHERRESET_START = 0x1F;
        public const ushort ADRTYP_SPEICHERRESET_END = 0x25;

        /** Wie die Zusatzinfo in P20 Geräten im Text markiert wird. */
        public const string szMORETEXT = " -->";

        /* SD State constants; entire parameter data as well as individual parameters can be set to this states when receiving service info */
        public const short MPSTATE_NONE = 0;
        public const short MPSTATE_EDITED = 1;
        public const short MPSTATE_READONLY = 2;
        public const short MPSTATE_READONLYFPC = 3;

        public static int FILENAME_MAX = 260;
        public static int BUFSIZ = 512;

    };// class parameters
}// namespace
