/*
 * Holds two enums: ParameterFlag codes the kind of special item a parameter is, and RuleViewType
 * lists view kinds. ParameterFlag has three bands: negative values for non-flag parameters, device
 * flag codes from 0x01 to 0x4C closed by EndOfSpecialItems at 0xFF, and database flags from 0x100
 * upward, which stay clear of the device range.
 */
namespace DataModel.G5
{
    // now PI only support the flags under.
    public enum ParameterFlag
    {
        // non-flag parameters.
        UNKNOWN = -2,                       // e.g. Logic structure are not supported in PI.
        /// <summary>
        /// NULL is -1 and UNKNOWN is -2, so casting a device code of 0x01 or higher can never
        /// produce either of them.
        /// </summary>
        NULL = -1,                          // non-flag parameters.

        EmptyLine = 0x01,

        // flag parameters.
        Password = 0x02,

        UserStrings = 0x03,
        OutputMatrix = 0x04,
        BlockMatrix = 0x05,

        EventBuffer = 0x06,

        UndefinedItem = 0x07, // show on menu
        DynamicItems = 0x08, // 不显示无需显示的参数，降低CPU开销

        Subtitle = 0x09,
        PqDiagram = 0x0A,
        ConfirmedWrite = 0x0B,
        DoNotWriteBackFromFile = 0x0C,

        FlagAndDependencies = 0x0D,
        FaultLog = 0x0E,
        TimeStamp = 0x0F,

        // Extended digital inputs matrix
        ArMatrix = 0x010,

        /// <summary>
        /// 0x011 is 17 and 0x010 is 16; the leading zero does not change the value, and the codes
        /// continue on from TimeStamp at 0x0F.
        /// </summary>
        Ignore = 0x011,

        NextPage = 0x012,

        // Physical address (MSB) of MP, VRC/C
        MsbAddress = 0x013,

        BreakViewing = 0x014,

        VectorDiagram = 0x015,

        CollectValues = 0x016,
        Title = 0x017,

        /// <summary>
        /// 0x0018 is 24, the next code after Title at 0x017; the four-digit form continues up to
        /// 0x0030 with no change in meaning.
        /// </summary>
        DrControl = 0x0018,

        // Printout supports.
        IpAddress = 0x0019,

        Logic = 0x001A,
        FaultLog2 = 0x001B,

        Mimic = 0x001C,

        SettingGroup = 0x001D,
        SettingGroupsCommon = 0x001E,

        IEC103Config = 0x001F,

        ConditionalEnable = 0x0020,

        Matrix = 0x0021,

        DirMode = 0x0022,
        /// <summary>
        /// FastDisplay shares 0x22 with DirMode, so the two compare equal, and turning 0x22 back
        /// into a name yields only one of them; code cannot tell which flag a 0x22 value meant.
        /// </summary>
        FastDisplay = 0x0022,

        ProfibusList = 0x0023,
        ExtLedMatrix = 0x0024,
        HorizontalLines = 0x0025,
        Table = 0x0026,
        MatrixLines = 0x0027,
        ActiveSignal = 0x0028,
        EnumMask = 0x0029,
        Bitmap = 0x002A,
        PanelButtons = 0x002B,
        ExtAccessLevel = 0x002C,
        RefreshMenu = 0x002D,
        RefreshView = 0x002E,
        ChartDisplay = 0x002F,
        VirtualMeasControl = 0x0030,
        LdpDiagram = 0x0031,
        DiffDiagram = 0x0032,
        ToggleBt = 0x0033,
        LongString = 0x0034,
        ArcAemConfig = 0x0035,
        BranchBegin = 0x0036,
        BranchEnd = 0x0037,

        // Folder levels
        Folders = 0x38,
        PCHelperItems = 0x39,

        CommandItem = 0x3A,
        LedLabelPrintout = 0x3B,

        /// <summary>
        /// The rule codes are not contiguous: 0x3C, 0x43 to 0x45 and 0x47 have no member, so
        /// casting one of them gives a value that Enum.IsDefined rejects.
        /// </summary>
        VisibilityDependencyRule = 0x3D,
        EnableDependencyRule = 0x3E,
        PropertyDependencyRule = 0x3F,

        VirtualMeasControlSvSender = 0x40,

        MenuVisibilityDependencyRule = 0x41,
        PropertyDependencyRuleExt = 0x42,

        CustomDependencyRule = 0x46,

        AdvancedLogic = 0x48,
        MimicGroup = 0x49,
        NotWritableParameters = 0x4A,
        ZigbeeSensorNetwork = 0x4B,

        Curve = 0x4C,
        // Termination Flag for PMServer (not included on the translation)
        EndOfSpecialItems = 0xFF,

        // Item, view and rule flags of the device database (VS4) that the services read.
        ACTIVE_ONLY_IN_SGRP = 0x100,
        /// <summary>
        /// From ACTIVE_ONLY_IN_SGRP at 0x100 to WriteOnly at 0x132, the 51 members run one apart in
        /// ordinal name order. Inserting a new name at its sorted place would renumber every later
        /// member and change any value that is stored or compared by number.
        /// </summary>
        AC_ONLY_RULE = 0x101,
        ADVANCED_LOGIC_UI = 0x102,
        AVAIL_RULE = 0x103,
        ActiveUserLogicElement = 0x104,
        BinaryList = 0x105,
        BlockMatrixElement = 0x106,
        Checkbox = 0x107,
        CheckboxList = 0x108,
        CheckboxMatrix = 0x109,
        EXPERT_ONLY_OPERATION_PARAMETER = 0x10A,
        FLAGGED = 0x10B,
        Hidden = 0x10C,
        HiddenVisible = 0x10D,
        IEC103ASDUTAB = 0x10E,
        IEC103INFO_TAB = 0x10F,
        IEC_UI = 0x110,
        Independent = 0x111,
        LANG = 0x112,
        LINE_FEED = 0x113,
        LOGIC_UI = 0x114,
        LogmatElement = 0x115,
        LowMatrixElement = 0x116,
        MIMICS_CFG_UI = 0x117,
        MatrixDefElement = 0x118,
        MatrixElement = 0x119,
        Menu = 0x11A,
        NEW_ROW_IN_TAB = 0x11B,
        PROFIBUS_LST = 0x11C,
        PTYPE_ENDPARAMETER = 0x11D,
        PTYPE_INPUT = 0x11E,
        PTYPE_MATRIX = 0x11F,
        PTYPE_PARAMETER = 0x120,
        PTYPE_TABLEINDEX = 0x121,
        ProfibusText = 0x122,
        READ_ONLY_RULE = 0x123,
        ReadOnly = 0x124,
        SECTION = 0x125,
        SETTING_GROUP = 0x126,
        SmartSetup = 0x127,
        SmartTool = 0x128,
        TABLE = 0x129,
        TABLE_ARC_AEM = 0x12A,
        TIME_SCHEDULE_SETTING = 0x12B,
        USER_LOGIC = 0x12C,
        VISIBILITY_INVERSION_RULE = 0x12D,
        VISIBILITY_OR_RULE = 0x12E,
        VISIBILITY_RULE = 0x12F,
        VS_NOT_EXIST = 0x130,
        WEEK_SCHEDULE_SETTING = 0x131,
        WriteOnly = 0x132,
    }

    public enum RuleViewType
    {
        /// <summary>
        /// Undefined is 0, so a default RuleViewType is Undefined.
        /// </summary>
        Undefined,
        BasicParameter,
        Group,
        Table,
        FileParseMode,
    }
}
