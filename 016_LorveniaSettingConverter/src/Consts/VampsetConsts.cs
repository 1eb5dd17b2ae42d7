using System.Diagnostics.CodeAnalysis;

namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// The upload/download specific constants.
    /// </summary>
    public static class VampsetConsts
    {
        #region Devices

        /// <summary>
        /// Wave4 device ID: 400.
        /// </summary>
        public const int DeviceWave4 = 400;

        #endregion Devices

        #region Vampset related Keywords

        /// <summary>
        /// "*** VAMPSET DOCUMENT ***"; opening key word for file format version 1.
        /// </summary>
        public const string VampsetDocument = @"*** VAMPSET DOCUMENT ***";

        /// <summary>
        /// "*** END OF DOCUMENT ***".
        /// </summary>
        public const string VampsetDocumentEnd = @"*** END OF DOCUMENT ***";

        /// <summary>
        /// "DEVICE".
        /// </summary>
        public const string Device = "DEVICE";

        /// <summary>
        /// "GROUP".
        /// </summary>
        public const string Group = "GROUP";

        /// <summary>
        /// "SUBGROUP".
        /// </summary>
        public const string Subgroup = "SUBGROUP";

        /// <summary>
        /// "PARAMETER".
        /// </summary>
        public const string Parameter = "PARAMETER";

        #endregion Vampset related Keywords

        #region RegEx

        /// <summary>
        /// RegEx pattern "<c>({@spaces})?({@label}):({@value})$</c>".
        /// </summary>
        public const string KeyValuePattern = @"( *)([^:]*):(.*)$";

        /// <summary>
        /// RegEx pattern "<c>({@spaces})DEVICE:({@value})$</c>".
        /// </summary>
        public const string DevicePattern = @"^( *)DEVICE:(.*)$";

        /// <summary>
        /// RegEx pattern "<c>({@spaces})GROUP:({@value})$</c>".
        /// </summary>
        public const string GroupPattern = @"^( *)GROUP:(.*)$";

        /// <summary>
        /// RegEx pattern "<c>({@spaces})SUBGROUP:({@value})$</c>".
        /// </summary>
        public const string SubgroupPattern = @"^( *)SUBGROUP:(.*)$";

        /// <summary>
        /// RegEx pattern "<c>({@spaces})PARAMETER:({@value})$</c>".
        /// </summary>
        public const string ParameterPattern = @"^( *)PARAMETER:(.*)$";

        /// <summary>
        /// RegEx pattern "<c>({@spaces})({@label}):({@value})$</c> || <c>({@spaces})({@value})$</c>".
        /// </summary>
        public const string PropertyPattern = @"^( *)(?:([^:]*):)?(.*)$";

        /// <summary>
        /// Parameter indentation prefix (5 spaces).
        /// </summary>
        public const string ParameterPrefix = @"     ";

        /// <summary>
        /// Mutli-lines indentation prefix (8 spaces).
        /// </summary>
        public const string MultiLinePrefix = @"        ";

        /// <summary>
        /// Indented key/value pair format (2).
        /// </summary>
        public const string IndentedKeyValuePairFormat = @"{0}{1}:{2}";

        /// <summary>
        /// Indented key format (1).
        /// </summary>
        public const string IndentedKeyFormat = @"{0}{1}:";

        /// <summary>
        /// Indented value format (1).
        /// </summary>
        public const string IndentedValueFormat = @"{0}{1}";

        #endregion RegEx

        #region Device property names

        /// <summary>
        /// Device property OrderCode.
        /// </summary>
        public const string DevicePropertyOrderCode = @"OrderCode";

        /// <summary>
        /// Device property LorveniaFlag.
        /// </summary>
        public const string DevicePropertyLorveniaFlag = @"LorveniaFlag";

        #endregion Device property names

        #region Property names

        /// <summary>
        /// Property Folder.
        /// </summary>
        public const string PropertyFolder = @"Folder";

        /// <summary>
        /// Property Unit.
        /// </summary>
        public const string PropertyUnit = @"Unit";

        /// <summary>
        /// Property Length.
        /// </summary>
        public const string PropertyLength = @"Length";

        /// <summary>
        /// Property Label.
        /// </summary>
        public const string PropertyLabel = @"Label";

        /// <summary>
        /// Property Desc.
        /// </summary>
        public const string PropertyDesc = @"Desc";

        /// <summary>
        /// Property Access.
        /// </summary>
        public const string PropertyAccess = @"Access";

        /// <summary>
        /// Property ReadAccess.
        /// </summary>
        public const string PropertyReadAccess = @"ReadAccess";

        /// <summary>
        /// Property WriteAccess.
        /// </summary>
        public const string PropertyWriteAccess = @"WriteAccess";

        /// <summary>
        /// Property Range.
        /// </summary>
        public const string PropertyRange = @"Range";

        /// <summary>
        /// Property Value.
        /// </summary>
        public const string PropertyValue = @"Value";

        /// <summary>
        /// Property ValuePrev.
        /// </summary>
        public const string PropertyValuePrev = @"ValuePrev";

        /// <summary>
        /// Property TypeFlags.
        /// </summary>
        public const string PropertyTypeFlags = @"TypeFlags";

        /// <summary>
        /// Property DependValue.
        /// </summary>
        public const string PropertyDependValue = @"DependValue";

        /// <summary>
        /// Property ValueCount.
        /// </summary>
        public const string PropertyValueCount = @"ValueCount";

        /// <summary>
        /// Property ValueType.
        /// </summary>
        public const string PropertyValueType = @"ValueType";

        /// <summary>
        /// Property ItemRead.
        /// </summary>
        public const string PropertyItemRead = @"ItemRead";

        /// <summary>
        /// Property ItemRead deafult value is '<c>0</c>'.
        /// </summary>
        public const int PropertyItemReadDefaultValue = 0;

        #endregion Property names

        #region Parameter names

        /// <summary>
        /// Parameter /DEVICE.
        /// </summary>
        public const string DeviceId = @"/DEVICE";

        /// <summary>
        /// Parameter /DeviceName.
        /// </summary>
        public const string ParameterDeviceName = @"/DeviceName";

        /// <summary>
        /// Parameter ChnInfo.
        /// </summary>
        public const string ParameterChnInfo = @"ChnInfo";

        #endregion Parameter names

        #region Reading and Writing

        /// <summary>
        /// Separator character '<c>-</c>' used between a product type and its variant in "/DeviceName" parameters, e.g. "<c>Wave4</c>-<c>P</c>" or "<c>P521</c>-<c>A</c>".
        /// </summary>
        public const char DeviceTypeSeparatorChar = '-';

        #endregion Reading and Writing

        #region Split Into Values

        /// <summary>
        /// The empty value string: "-".
        /// </summary>
        public const string EmptyValue = @"-";

        /// <summary>
        /// Maximum bit count: 16.
        /// </summary>
        public const int MaxBitCount = 16;

        #endregion Split Into Values

        #region Matrices

        /// <summary>
        /// Output matrix null description: "NULL".
        /// </summary>
        public const string OutputMatrixDescriptionNull = @"NULL";

        /// <summary>
        /// Output matrix description: "Output matrix".
        /// </summary>
        public const string OutputMatrixDescription = @"Output matrix";

        /// <summary>
        /// Output matrix identifier: "OutputMatrix".
        /// </summary>
        public const string OutputMatrixId = @"OutputMatrix";

        /// <summary>
        /// LED matrix identifier: "LedMatrix".
        /// </summary>
        public const string LedMatrixId = @"LedMatrix";

        /// <summary>
        /// Block matrix identifier: "BlockMatrix".
        /// </summary>
        public const string BlockMatrixId = @"BlockMatrix";

        /// <summary>
        /// Output matrix name: "Output matrix".
        /// </summary>
        public const string OutputMatrixName = @"Output matrix";

        /// <summary>
        /// LED matrix name: "LED matrix".
        /// </summary>
        public const string LedMatrixName = @"LED matrix";

        /// <summary>
        /// Block matrix name: "Block matrix".
        /// </summary>
        public const string BlockMatrixName = @"Block matrix";

        /// <summary>
        /// Output matrix group: "OutputMatrix".
        /// </summary>
        public const string GroupOutputMatrix = @"OutputMatrix";

        /// <summary>
        /// LED matrix group: "VS_3xxLEDs".
        /// </summary>
        public const string GroupLedMatrix = @"VS_3xxLEDs";

        /// <summary>
        /// Block matrix group: "VS_BlockMatrix".
        /// </summary>
        public const string GroupBlockMatrix = @"VS_BlockMatrix";

        /// <summary>
        /// Output matrix translation identifier: "VS_OutputMatrix".
        /// </summary>
        public const string OutputMatrixTranslationId = @"VS_OutputMatrix";

        /// <summary>
        /// Output matrix connection prefix: "OMC_".
        /// </summary>
        public const string OMCPrefix = @"OMC_";

        /// <summary>
        /// Output matrix block connection prefix: "OMCB_".
        /// </summary>
        public const string OMCBPrefix = @"OMCB_";

        /// <summary>
        /// Channel info RegEx pattern: "<c>^\s*([0-9]+)\s+([0-9]+)\s+([0-9]+)\s+(.*)\t(.*)\s*$</c>".
        /// </summary>
        public const string ChannelInfoPattern = @"^\s*([0-9]+)\s+([0-9]+)\s+([0-9]+)\s+(.*)\t(.*)\s*$";

        /// <summary>
        /// Maximum number of channels in use: 32.
        /// </summary>
        public const int ChannelsInUseMaxNumber = 32;

        /// <summary>
        /// Parameter ExistingRelaysAndLeds.
        /// </summary>
        public const string ParameterExistingRelaysAndLeds = @"ExistingRelaysAndLeds";

        /// <summary>
        /// Parameter RelaysAndLedsList.
        /// </summary>
        public const string ParameterRelaysAndLedsList = @"RelaysAndLedsList";

        /// <summary>
        /// Parameter BlockStages.
        /// </summary>
        public const string ParameterBlockStages = @"BlockStages";

        #endregion Matrices

        #region Tables

        /// <summary>
        /// LED configuration table identifier.
        /// </summary>
        public const string TableLedConfigId = @"/VS_LED_CONFIG/LED_DescrsList";

        /// <summary>
        /// Digital input names table identifier.
        /// </summary>
        public const string TableDINameId = @"/VS_DI_Name/DInum";

        /// <summary>
        /// Digital inputs table identifier.
        /// </summary>
        public const string TableDIId = @"/VS_DI/DInum";

        /// <summary>
        /// Left LED names table identifier.
        /// </summary>
        public const string TableLedNameLId = @"/VS_LED_Name/LEDLabelsL";

        /// <summary>
        /// Right LED names table identifier.
        /// </summary>
        public const string TableLedNameRId = @"/VS_LED_Name/LEDLabelsR";

        /// <summary>
        /// P52 LED names table identifier.
        /// </summary>
        public const string TableLedNameP52Id = @"/VS_LED_Name_3xx_P52/LED_DescrsL_P52";

        /// <summary>
        /// P53 LED names table identifier.
        /// </summary>
        public const string TableLedNameP53Id = @"/VS_LED_Name_3xx_P53/LED_DescrsL_3xx";

        /// <summary>
        /// RTD board 1 table identifier.
        /// </summary>
        public const string TableRtd1Id = @"/VS_RTD_Stage/L_Brd1_RTD";

        /// <summary>
        /// RTD board 2 table identifier.
        /// </summary>
        public const string TableRtd2Id = @"/VS_RTD_Stage/L_Brd2_RTD";

        /// <summary>
        /// LEDs enabled parameter identifier.
        /// </summary>
        public const string ParameterLedsEnabledId = @"/VS_LED_CONFIG/VS_LEDEna";

        /// <summary>
        /// LEDs parameter identifier.
        /// </summary>
        public const string ParameterLedsId = @"/VS_LED_CONFIG/LED_DescrsList";

        /// <summary>
        /// LEDs latch parameter identifier.
        /// </summary>
        public const string ParameterLedsLatchId = @"/VS_LED_CONFIG/LED_Latchs_Set";

        /// <summary>
        /// LEDs blink parameter identifier.
        /// </summary>
        public const string ParameterLedsBlinkId = @"/VS_LED_CONFIG/LED_Blinks_Set";

        #endregion Tables

        #region Logic

        /// <summary>
        /// Logic group: "VS_Logic".
        /// </summary>
        public const string GroupLogic = @"VS_Logic";

        /// <summary>
        /// Parameter OMC_LMatrix.
        /// </summary>
        public const string OMC_LMatrix = @"OMC_LMatrix";

        /// <summary>
        /// Parameter OMC_Log.
        /// </summary>
        public const string OMC_Log = @"OMC_Log";

        /// <summary>
        /// Parameter LogOutRedir.
        /// </summary>
        public const string LogOutRedir = @"LogOutRedir";

        /// <summary>
        /// Parameter LogInfo.
        /// </summary>
        public const string LogInfo = @"LogInfo";

        /// <summary>
        /// Minimum value of the logic extended mode: 240.
        /// </summary>
        public const int LogicExtendedModeMinimum = 240;

        #endregion Logic

        #region Translations

        /// <summary>
        /// Dictionary version 1 element: "DeviceLanData".
        /// </summary>
        public const string DictionaryV1DeviceLanData = @"DeviceLanData";

        /// <summary>
        /// Dictionary version 1 element: "DBItem".
        /// </summary>
        public const string DictionaryV1DBItem = @"DBItem";

        /// <summary>
        /// Dictionary version 1 element: "Label".
        /// </summary>
        public const string DictionaryV1Label = @"Label";

        /// <summary>
        /// Dictionary version 1 element: "Description".
        /// </summary>
        public const string DictionaryV1Description = @"Description";

        /// <summary>
        /// Dictionary link prefix: "@".
        /// </summary>
        public const string DictionaryLinkPrefix = @"@";

        /// <summary>
        /// Parameter attribute type label: "L".
        /// </summary>
        public const string ParameterAttributeTypeLabel = @"L";

        /// <summary>
        /// Parameter attribute type description: "D".
        /// </summary>
        public const string ParameterAttributeTypeDescription = @"D";

        /// <summary>
        /// Parameter attribute type enumeration: "E".
        /// </summary>
        public const string ParameterAttributeTypeEnumeration = @"E";

        /// <summary>
        /// Parameter attribute type value: "V".
        /// </summary>
        public const string ParameterAttributeTypeValue = @"V";

        /// <summary>
        /// Application option: "ApplOption".
        /// </summary>
        public const string ApplicationOption = @"ApplOption";

        /// <summary>
        /// Application translation placeholder: "T>".
        /// </summary>
        public const string ApplicationTranslationPlaceholder = @"T>";

        #endregion Translations

        #region Stages

        /// <summary>
        /// Stage prefix: "Stage_".
        /// </summary>
        public const string StagePrefix = @"Stage_";

        /// <summary>
        /// Parameter /StageInfo1.
        /// </summary>
        public const string ParameterStageInfo1 = @"/StageInfo1";

        /// <summary>
        /// Channel flag of a valid stage: 1.
        /// </summary>
        public static readonly int ChannelValidStage = 1;

        /// <summary>
        /// Channel flag of a blockable stage: 2.
        /// </summary>
        public static readonly int ChannelBlockableStage = 2;

        /// <summary>
        /// Channel flag of an enabled stage: 4.
        /// </summary>
        public static readonly int ChannelEnabledStage = 4;

        #endregion Stages
    }
}
