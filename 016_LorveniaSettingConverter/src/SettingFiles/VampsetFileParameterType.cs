#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    /// <summary>
    /// Special line type codes in Vampset files; the numbers are read from files and must not
    /// change.
    /// </summary>
    public enum VampsetFileParameterType
    {
        UNKNOWN = -2,
        NULL = -1,
        Ignore_0 = 0,
        EmptyLine = 1,
        Password = 2,
        UserStrings = 3,
        OutputMatrix = 4,
        BlockMatrix = 5,
        EventBuffer = 6,
        UndefinedItem = 7,
        DynamicItems = 8,
        Subtitle = 9,
        PqDiagram = 10,
        ConfirmedWrite = 11,
        DoNotWriteBackFromFile = 12,
        FlagAndDependencies = 13,
        FaultLog = 14,
        TimeStamp = 15,
        ArMatrix = 16,
        Ignore = 17,
        NextPage = 18,
        MsbAddress = 19,
        BreakViewing = 20,
        VectorDiagram = 21,
        CollectValues = 22,
        Title = 23,
        DrControl = 24,
        IpAddress = 25,
        Logic = 26,
        FaultLog2 = 27,
        Mimic = 28,
        SettingGroup = 29,
        SettingGroupsCommon = 30,
        IEC103Config = 31,
        ConditionalEnable = 32,
        Matrix = 33,
        /// <summary>
        /// DirMode and FastDisplay share 34, so a value of 34 converts back to only one of the two
        /// names.
        /// </summary>
        DirMode = 34, // P5IED-2453
        FastDisplay = 34, // P5IED-2453
        ProfibusList = 35,
        ExtLedMatrix = 36,
        HorizontalLines = 37,
        Table = 38,
        MatrixLines = 39,
        ActiveSignal = 40,
        EnumMask = 41,
        Bitmap = 42,
        PanelButtons = 43,
        ExtAccessLevel = 44,  // ExtAccessLevelItem
        RefreshMenu = 45,     // RefreshMenuItem
        RefreshView = 46,     // RefreshViewItem
        ChartDisplay = 47,    // ChartDisplay
        VirtualMeasControl = 48,	// Definitions for virtual measurement controls
        LdpDiagram = 49,      // LDP diagram DVVf12710
        DiffDiagram = 50,      // Diff diagram DVVf12710
        ToggleBt = 51,   // Two-state Button DVVf12498 Grid configuration
        LongString = 52,  // Long String - support to 500 characters - DVVf12792
        ArcAemConfig = 53,  // Arc fault protection diagram - DVVf13143
        BranchBegin = 54,  // Branch begin marker
        BranchEnd = 55,  // Branch end marker
        Folders = 56,  // Folder definitions for parameters
        PCHelperItems = 57,  // Parameters, of which values are printed after a new setting file is saved.
        /// <summary>
        /// 60 is not listed, so a line with that code has no name here.
        /// </summary>
        CommandItem = 58,  // Items, which have no value and they are called by pressing the ENTER key.
						// *** VALUE 59 is dynamic string LedLabelPrintout ***
        LedLabelPrintout = 59,  // This item is never printed in a file, it only changes the label printed on the
								// next LED line to match the next printed LED number.

        VisibilityDependencyRule = 61,   // Dependency rule for determining if an item is visible in menu (also write access set)
        EnableDependencyRule = 62,   // Dependency rule for determining if an item is editable (but visible in menu)
        PropertyDependencyRule = 63,   // Dependency rule for specific properties, for example the number of states (range/set/enum) of an item
        VirtualMeasControlSvSender = 64,	// The added SV sender instance item associated with an ANSI virtual meas control
        MenuVisibilityDependencyRule = 65,   // Dependency for determining if a menu item should be visible. 1: visible if object visible,
                                             // 0 : visible if all of the rows are dependant and non-visible
        PropertyDependencyRuleExt = 66,   // Dependency rule for specific properties, for example the number of states (range/set/enum) of an item
                                          // The PropertyDependencyRuleExt resolves some example cases depended onto the breaker type and published 
                                          // in TD_TSE1020 in the different profeccional sheets.
        CustomDependencyRule = 70,   // Dependency rule for selecting a correct parameter to display
        /// <summary>
        /// Line type that is skipped when reading file content.
        /// </summary>
        Ignore_71 = 71,   // Ignore this line in vf2-file content (for future in-file tweaks)
        AdvancedLogic = 72,   // Logic functions released in P3 firmwares 6.0.X
        MimicGroup = 73,   // Mimic displays done by this software, not in device
        /// <summary>
        /// 255 marks the end of the special item codes.
        /// </summary>
        NotWritableParameters = 74,   // Written only in case of profound FPGA update (old re-strer is hard coded for command 74
                                      // so all new items new commands must be introduced here)
        EndOfSpecialItems = 255
    };
}
