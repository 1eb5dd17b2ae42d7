/*
 * Defines enumerations and default constants for device models, modes, scheme layout choices,
 * equipment states, phases, serial and Ethernet settings, and message boxes. The CT, isolator,
 * circuit-breaker and bus-coupler state enums reserve zero for an unknown state. Several others
 * start at 1, so a zero-initialised value of those matches no named member.
 */
namespace MelbeZo.Globals
{
    public enum teIED
    {
        P746_1K_IED = 1,
        P746_1M_IED = 2,
        P746_2M_IED = 3,
        UNSUPPORTED = 4
    }

    public enum teP746Mode
    {
        One_Box_Mode = 1,
        Three_Box_Mode
    }

    public enum teSchemeVersion
    {
        Version_1_0 = 1,
        Version_2_0
    }

    public enum teZoneType
    {
        Zone_1 = 1,
        Zone_2,
        Zone_3,
        Zone_4
    }

    /// <summary>
    /// Each value equals the number of CTs it names (0, 1 or 2); the two isolator-group enums below
    /// follow the same pattern.
    /// </summary>
    public enum teBbGrpCtType
    {
        NoCtPresent = 0,
        SinlgleCtPresent = 1,
        DoubleCtPresent = 2
    }

    public enum teBbIsoGrpType
    {
        NoIsolatorPresent = 0,
        SingleIsolatorGrp = 1,
        DoubleIsolatorGrp = 2
    }

    public enum teFdrGrpIsoGrpType
    {
        NoIsolatorPresent = 0,
        SingleIsolatorGrp = 1,
        DoubleIsolatorGrp = 2
    }

    /// <summary>
    /// A default instance has no CTs, no isolator group and no CB, and eBusbarsTied reads BUS12
    /// because that member is zero, not NOT_TIED.
    /// </summary>
    public struct tstBbGrpNodesInfo
    {
        public tstBbGrpCtInfo stCt1Info;
        public tstBbGrpCtInfo stCt2Info;
        public teBbIsoGrpType eIsoGrpType;
        public bool boCbPresent;
        public bool boIsoSwapped;
        public teBusbarsTied eBusbarsTied;
    }

    public struct tstBbGrpCtInfo
    {
        public bool boCtPresent;
        public int i32AscCt;
    }

    /// <summary>
    /// Pairs are ordered by the higher bus, then the lower: BUS14 is 3 and BUS34 is 5, leaving
    /// NOT_TIED at 6.
    /// </summary>
    public enum teBusbarsTied
    {
        BUS12 = 0,
        BUS13,
        BUS23,
        BUS14,
        BUS24,
        BUS34,
        NOT_TIED
    }

    public enum teCtState
    {
        CT_UNKNOWN = 0,
        CT_HEALTHY,
        CT_ERROR,
        CT_TIMED_OUT,
    }

    public enum teIsoState
    {
        ISO_UNKNOWN = 0,
        ISO_OPEN,
        ISO_CLOSED,
        ISO_ALARM,
        ISO_TIMED_OUT
    }

    public enum teCbState
    {
        CB_UNKNOWN = 0,       // This is a pseudo state - no DI Change event received yet
        CB_OPEN,
        CB_OPEN_UNHEALTHY,
        CB_CLOSED,
        CB_CLOSED_UNHEALTHY,
        CB_ALARM,
        CB_TIMED_OUT
    }

    public enum teBusCouplerState
    {
        BUS_COUPLER_UNKNOWN = 0,
        BUS_COUPLER_NOT_READY_OPEN,
        BUS_COUPLER_NOT_READY_CLOSED,
        BUS_COUPLER_READY_OPEN,
        BUS_COUPLER_READY_CLOSED,
        BUS_COUPLER_ALARM
    }

    /// <summary>
    /// REMOTE_MODE is zero, so a default value reads as remote rather than MODE_UNKNOWN, which is
    /// 3.
    /// </summary>
    public enum teMode
    {
        REMOTE_MODE = 0,
        LOCAL_MODE,
        PROTECTION_DISABLED_MODE,
        MODE_UNKNOWN
    }

    public enum tePhase
    {
        Phase_A,
        Phase_B,
        Phase_C,
    }

    public enum teSettingGroup
    {
        Group_1,
        Group_2,
        Group_3,
        Group_4
    }

    /// <summary>
    /// Declared without an access modifier, so this enum is internal to its assembly, as is
    /// teKeyType below.
    /// </summary>
    enum teTieGrpType
    {
        TIE_GRP_1,
        TIE_GRP_2,
        TIE_GRP_3,
        TIE_GRP_4,
        TIE_GRP_5,
        TIE_GRP_6
    }


    #region Login Dialog

    /// <summary>
    /// Phase_A to Phase_C share numbers 0 to 2 with tePhase, so a cast between the two keeps those
    /// phases, while All_Phases is 4 and the value 3 has no name.
    /// </summary>
    public enum teProtectedPhase
    {
        Phase_A = 0,
        Phase_B,
        Phase_C,
        All_Phases = 4
    }

    enum teKeyType
    {
        HEXADECIMAL = 1,
        DECIMAL,
        STRING
    }

    #endregion

    /// <summary>
    /// DFLT_PARITY holds the same character as PARITY_EVEN, so defaults give 19200 baud, even
    /// parity, 8 data bits and 1 stop bit.
    /// </summary>
    public static class SERIAL_PORT_SETTINGS
    {
        public const byte DFLT_COM_PORT_NO = 1;
        public const ushort DFLT_BAUD_RATE = 19200;
        public const char DFLT_PARITY = 'E';
        public const byte DFLT_DATA_BITS = 8;
        public const byte DFLT_STOP_BITS = 1;
        public const char PARITY_NONE = 'N';
        public const char PARITY_EVEN = 'E';
        public const byte DFLT_DEVICE_ADDRESS = 1;
    }

    #region For Ethernet

    /// <summary>
    /// Defaults describe an unset link: an unspecified IP, no fixed TCP port (number 0), no bay
    /// unit, and bay and device address 1.
    /// </summary>
    public static class ETHERNET_PORT_SETTINGS
    {
        public const string DFLT_IP_ADDRESS = "0.0.0.0";
        public const bool DFLT_FIXED_TCP_PORT_STATUS = false;
        public const ushort DFLT_FIXED_TCP_PORT_NO = 0;
        public const bool DFLT_ATTACHED_TO_BAY_UNIT_STATUS = false;
        public const byte DFLT_BAY_ADDRESS = 1;
        public const byte DFLT_DEVICE_ADDRESS = 1;
    }

    #endregion

    #region Message Box

    public enum MsgType
    {
        None = 0,
        Error,
        Warning,
        Information
    }

    public enum MsgBoxButtons
    {
        Ok = 0,
        OkCancel,
        YesNoCancel
    }

    #endregion
}
