namespace IEC103DotNetDriver.SR
{
    // Codes of the data model and the parameter file, under the names the ported code uses; the values
    // are those of Parameters where it holds them.

    /// <summary>
    /// Data point types (getDPTyp).
    /// </summary>
    internal static class DTYP
    {
        public const ushort ANALOG = Parameters.DPTYP_ANALOG;
        public const ushort AUSWAHLTAB = Parameters.DPTYP_AUSWAHLTAB;
        public const ushort KONFIGTAB = Parameters.DPTYP_KONFIGTAB;
        public const ushort LOGIKTAB_ODER = Parameters.DPTYP_MAUSN;
        public const ushort LOGIKTAB = Parameters.DPTYP_LOGIK;
        public const ushort ANALOGEVENT = Parameters.DPTYP_EMW_A;
        public const ushort AUSWAHLTAB_EVENT = Parameters.DPTYP_EMW_T;
        public const ushort RESET = Parameters.DPTYP_RESET;
        public const ushort LOGIKTAB_MAUSN = Parameters.DPTYP_DNP;
        public const ushort BIT_STREAM = Parameters.DPTYP_BITSTREAM;
        public const ushort TEXT = Parameters.DPTYP_TEXT;
    }

    /// <summary>
    /// Variable types of a point (getMPATyp).
    /// </summary>
    internal static class MPATYPE
    {
        public const ushort MPAT_UW = Parameters.MPATYP_WORD;
        public const ushort MPAT_W = Parameters.MPATYP_INT;
        public const ushort MPAT_UL = Parameters.MPATYP_DWORD;
        public const ushort MPAT_EIN_KONFIG = Parameters.MPATYP_KONFIG;
        public const ushort MPAT_EIN_LOGIK = Parameters.MPATYP_LOGIK;
        public const ushort MPAT_EIN_MAUSN = Parameters.MPATYP_MAUSN;
        public const ushort MPAT_EIN_MAUSNDNP = Parameters.MPATYP_DNP;
        public const ushort MPAT_EIN_TEXT = Parameters.MPATYP_TEXT;
    }

    /// <summary>
    /// Operators of the logic tables (getLogikOp); the DNP tables use the class codes.
    /// </summary>
    internal static class BLogOp
    {
        public const byte LOP_OR = Parameters.OP_OR;
        public const byte LOP_AND = Parameters.OP_AND;
        public const byte LOP_ORNOT = Parameters.OP_ORNOT;
        public const byte LOP_ANDNOT = Parameters.OP_ANDNOT;
        public const byte LOP_NUL = Parameters.OP_CLASSNONE;
        public const byte LOP_EIN = Parameters.OP_CLASS0;
        public const byte LOP_ODR = Parameters.OP_CLASS1;
        public const byte LOP_UND = Parameters.OP_CLASS3;
    }

    /// <summary>
    /// Fields of an IP address point.
    /// </summary>
    internal static class MPIpAddr
    {
        public const int FIELD_CNT = 4;
    }

    /// <summary>
    /// Special numbers (getSondNr) of the identity points.
    /// </summary>
    internal static class BMapNummer
    {
        public const ushort MBA_97_5_BESTELL_NR = 97;
        public const ushort MBA_98_11_FNUMMER = 98;
        public const ushort MBA_806_11_VERS_DMOD = 806;
    }

    /// <summary>
    /// Address of the logic group; the data models here carry no such group, so it is the address 0/0.
    /// </summary>
    internal static class BSANummer
    {
        public const byte BSANR_LOGIKEDITOR = 0;
        public const byte MBANR_LOGIK = 0;
    }

    /// <summary>
    /// Record types of the parameter file: device parameters (Datenart 1000) and the program memory
    /// block (Datenart 2000).
    /// </summary>
    internal enum TRecordTypeIDs
    {
        RT_GERAETEPARAMETER = 1000,
        RT_PROGRAMMSPEICHERBLOCK = 2000
    }

    /// <summary>
    /// Error codes of the library, as in Parameters.
    /// </summary>
    internal enum IErrorStruct
    {
        IEC103_ERR_INVALID_GROUP_ID = Parameters.IEC103_ERR_INVALID_GROUP_ID,
        IEC103_ERR_INVALID_SETTING_IDX = Parameters.IEC103_ERR_INVALID_SETTING_IDX,
        IEC103_ERR_INVALID_COORDINATES = Parameters.IEC103_ERR_INVALID_COORDINATES,
        IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE = Parameters.IEC103_ERR_UNSUPPORTED_CONNECTION_TYPE,
        IEC103_ERR_NO_DATA = Parameters.IEC103_ERR_NO_DATA,
        IEC103_ERR_NO_CONNECTION = Parameters.IEC103_ERR_NO_CONNECTION
    }
}
