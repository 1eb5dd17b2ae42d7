using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;

namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// Global variables.
    /// </summary>
    public static class Globals
    {
        #region Languages (Cultures)

        /// <summary>
        /// Language English (United Kingdom): "en-GB".
        /// </summary>
        public const string LanguageEnGb = @"en-GB";

        /// <summary>
        /// Language English (United States): "en-US".
        /// </summary>
        public const string LanguageEnUs = @"en-US";

        /// <summary>
        /// Language Spanish (Spanish International Sort): "es-ES".
        /// </summary>
        public const string LanguageEsEs = @"es-ES";

        /// <summary>
        /// Language French (France): "fr-FR".
        /// </summary>
        public const string LanguageFrFr = @"fr-FR";

        /// <summary>
        /// Language Polish (Poland): "pl-PL".
        /// </summary>
        public const string LanguagePlPl = @"pl-PL";

        /// <summary>
        /// Default language is English (United Kingdom): "en-GB".
        /// </summary>
        public const string LanguageDefault = LanguageEnGb;

        /// <summary>
        /// Dummy language name used when reading the 'Reference' database.
        /// </summary>
        public const string LanguageRef = "en-REF";

        #endregion Languages (Cultures)

        #region Error message format provider

        /// <summary>
        /// Format provider used to format error messages.
        /// </summary>
        [SuppressMessage("Design", "CA1062:Validate arguments of public methods", Justification = "It is okay since it is not a public method")]
        public static readonly CultureInfo ErrorMessageFormatProvider = CultureInfo.CurrentCulture;

        /// <summary>
        /// Culture-invariant format provider used for internal formatting.
        /// </summary>
        public static readonly CultureInfo InternalFormatProvider = CultureInfo.InvariantCulture;

        #endregion Error message format provider

        #region Formats

        /// <summary>
        /// Round-trip numeric format "G17": the shortest roundtrip format.
        /// </summary>
        public const string RoundTripNumericFormat = @"G17"; // always the primary precision, which is 17 for double

        /// <summary>
        /// 0 decimals fixed point numeric format "F0": 0 fractional digit.
        /// </summary>
        public const string FixedPointNumericFormat0 = @"F0"; // precision specifier (i.e. 0 fractional digit)

        /// <summary>
        /// 1 decimal fixed point numeric format "F1": 1 fractional digit.
        /// </summary>
        public const string FixedPointNumericFormat1 = @"F1";

        /// <summary>
        /// 2 decimals fixed point numeric format "F2": 2 fractional digits.
        /// </summary>
        public const string FixedPointNumericFormat2 = @"F2";

        /// <summary>
        /// 3 decimals fixed point numeric format "F3": 3 fractional digits.
        /// </summary>
        public const string FixedPointNumericFormat3 = @"F3";

        /// <summary>
        /// Fixed point numeric format "Fn" to use with a value that specifies precision.
        /// </summary>
        public const string FixedPointNumericFormat = @"F{0}";

        /// <summary>
        /// Excel percentage format 4 decimals fixed point numeric format "F4" (percentage).
        /// </summary>
        public const string ExcelPercentageFormat = @"F4";

        #endregion Formats

        #region Characters and strings

        /// <summary>
        /// Number Format Provider using DOT as decimal separator.
        /// </summary>
        [SuppressMessage("Performance", "CA1863:Use 'CompositeFormat'", Justification = "It is okay since it uses a constant format string")]
        public static readonly IFormatProvider NumberWithDotFormatProvider = new NumberFormatInfo() { NumberDecimalSeparator = "." };

        /// <summary>
        /// Number Format Provider using COMMA as decimal separator.
        /// </summary>
        [SuppressMessage("Performance", "CA1863:Use 'CompositeFormat'", Justification = "It is okay since it uses a constant format string")]
        public static readonly IFormatProvider NumberWithCommaFormatProvider = new NumberFormatInfo() { NumberDecimalSeparator = "," };

        /// <summary>
        /// Number styles accepted when parsing integer numbers.
        /// </summary>
        public static readonly NumberStyles IntegerNumberStyles = NumberStyles.Integer;

        /// <summary>
        /// Number styles accepted when parsing floating point numbers.
        /// </summary>
        public static readonly NumberStyles FloatNumberStyles = NumberStyles.Float;

        /// <summary>
        /// The '<c> </c>' space separator (regular space).
        /// </summary>
        [SuppressMessage("Performance", "CA1861:Avoid constant arrays as arguments", Justification = "It is okay since it is just a space string and not a very frequently used mehtod")]
        public static readonly string Space = new string(new char[] { ' ' });

        /// <summary>
        /// The '<c> </c>' non-breaking space separator.
        /// </summary>
        [SuppressMessage("Performance", "CA1861:Avoid constant arrays as arguments", Justification = "It is okay since it is just a space string and not a very frequently used mehtod")]
        public static readonly string NoBreakSpace = new string(new char[] { '\u00a0' });

        /// <summary>
        /// The dot '<c>.</c>' separator.
        /// </summary>
        public const char DotSeparator = '.';

        /// <summary>
        /// The comma '<c>, </c>' separator.
        /// </summary>
        public const string CommaSeparator = ", ";

        /// <summary>
        /// The semicolon '<c>;</c>' separator used in multiple selection enums.
        /// </summary>
        public const char MultipleSelectionEnumSeparator = ';';

        /// <summary>
        /// The comma '<c>,</c>' separator used in multiple selection enums.
        /// </summary>
        public const char MultipleSelectionEnumCommaSeparator = ',';

        /// <summary>
        /// The '<c>-></c>' tree separator is made of a hyphen and the 'greater than' sign.
        /// </summary>
        [SuppressMessage("Performance", "CA1861:Avoid constant arrays as arguments", Justification = "It is okay since it is just a space string and not a very frequently used mehtod")]
        public static readonly string[] SettingTreeSeparator = new string[] { "->" };

        #endregion Characters and strings

        #region RegEx

        /// <summary>
        /// Full match RegEx pattern: "<c>^{0}$</c>" where {0} is the string pattern to be placed between '^' and '$'.
        /// </summary>
        public const string FullMatchPattern = @"^{0}$";

        #endregion RegEx

        #region Settings

        /// <summary>
        /// Setting identifier format to use when generating bit settings identifiers:  "<c>{0}_BIT{1}</c>" where '{0}' is the register/coil identifier and '{1}' is the bit number.
        /// </summary>
        public const string SettingIdWithBitFormat = @"{0}_BIT{1}";

        /// <summary>
        /// Setting identifier format to use when generating bit-ON settings identifiers:  "<c>{0}_BIT{1}_ON</c>" where '{0}' is the register/coil identifier (just one bit) and '{1}' is the bit number.
        /// </summary>
        public const string SettingIdWithBitOnFormat = SettingIdWithBitFormat + @"_ON";

        /// <summary>
        /// Setting identifier format to use when generating bit-OFF settings identifiers:  "<c>{0}_BIT{1}_OFF</c>" where '{0}' is the register/coil identifier (just one bit) and '{1}' is the bit number.
        /// </summary>
        public const string SettingIdWithBitOffFormat = SettingIdWithBitFormat + @"_OFF";

        /// <summary>
        /// The '<c> -> </c>' tree separator is made of a regular space, a hyphen and the 'greater than' sign.
        /// </summary>
        public const string SettingTreeSeparatorWithSpaces = " -> ";

        /// <summary>
        /// The full display name RegEx pattern "<c>(.*)->(.*)</c>".
        /// </summary>
        public const string SettingFullDisplayNamePattern = @"(.*)->(.*)";

        /// <summary>
        /// The slash '<c>/</c>' separator in setting identifiers.
        /// </summary>
        public const char SettingIdSeparator = '/';

        /// <summary>
        /// The setting identifier RegEx pattern: "<c>^([^/]+)((?:/[^/]+)*(/[^/]+))/@(.+)$</c>".
        /// </summary>
        public const string SettingIdPattern = @"^([^/]+)((?:/[^/]+)*(/[^/]+))/@(.+)$";

        /// <summary>
        /// The item identifier RegEx pattern: "<c>^([^/]+)(.+)$</c>".
        /// </summary>
        public const string MatrixIdPattern = @"^([^/]+)(.+)$";

        /// <summary>
        /// The item identifier format: "<c>{0}{1}</c>".
        /// </summary>
        public const string ItemIdFormat = @"{0}{1}";

        /// <summary>
        /// The item identifier format provided the property name: "<c>{0}{1}/@{2}</c>".
        /// </summary>
        public const string ItemPropertyIdFormat = @"{0}{1}/@{2}";

        /// <summary>
        /// The setting property full name format: "<c>{0}{1} : {2}</c>".
        /// </summary>
        public const string SettingPropertyFullNameFormat = @"{0}{1} : {2}";

        /// <summary>
        /// The setting property full name string format that appends the unit symbol and the value:  "<c>{0} (={1} {2})</c>".
        /// </summary>
        public const string SettingPropertyFullNameAndValueWithUnitFormat = @"{0} (={1} {2})";

        #endregion Settings

        #region Devices

        /// <summary>
        /// The device model plus firmware format: "<c>{0} ({1})</c>".
        /// </summary>
        public const string DeviceModelAndFirmwareFormat = @"{0} ({1})";

        /// <summary>
        /// The device model only format: "<c>{0}</c>".
        /// </summary>
        public const string DeviceModelOnlyFormat = @"{0}";

        #endregion Devices

        #region Groups

        /// <summary>
        /// Device group: "Device".
        /// </summary>
        public const string SettingGroupDevice = @"Device";

        #endregion Groups

        #region Setting names

        /// <summary>
        /// Setting ModelNumber: "ModelNumber".
        /// </summary>
        public const string SettingModelNumber = @"ModelNumber";

        /// <summary>
        /// Setting property Length: "Length".
        /// </summary>
        public const string SettingPropertyLength = @"Length";

        /// <summary>
        /// Setting property Value: "Value".
        /// </summary>
        public const string SettingPropertyValue = @"Value";

        /// <summary>
        /// Setting property Min: "Min".
        /// </summary>
        public const string SettingPropertyMin = @"Min";

        /// <summary>
        /// Setting property Max: "Max".
        /// </summary>
        public const string SettingPropertyMax = @"Max";

        /// <summary>
        /// Setting property Precision: "Precision".
        /// </summary>
        public const string SettingPropertyPrecision = @"Precision";

        /// <summary>
        /// Setting property Step: "Step".
        /// </summary>
        public const string SettingPropertyStep = @"Step";

        /// <summary>
        /// Setting property Unit: "Unit".
        /// </summary>
        public const string SettingPropertyUnit = @"Unit";

        /// <summary>
        /// Setting property UnitId: "UnitId".
        /// </summary>
        public const string SettingPropertyUnitId = @"UnitId";

        /// <summary>
        /// Setting property ValueItems: "ValueItems".
        /// </summary>
        public const string SettingPropertyValueItems = @"ValueItems";

        /// <summary>
        /// Setting property TranslatedValueItems: "TranslatedValueItems".
        /// </summary>
        public const string SettingPropertyTranslatedValueItems = @"TranslatedValueItems";

        /// <summary>
        /// Setting property ValueBefore: "ValueBefore".
        /// </summary>
        public const string SettingPropertyValueBefore = @"ValueBefore";

        /// <summary>
        /// Setting property ValuePresentation: "ValuePresentation".
        /// </summary>
        public const string SettingPropertyValuePresentation = @"ValuePresentation";

        /// <summary>
        /// Setting property IsHidden: "IsHidden".
        /// </summary>
        public const string SettingPropertyIsHidden = @"IsHidden";

        #endregion Setting names

        #region Bits

        /// <summary>
        /// Bit 0 mask value (0x00000001): 1.
        /// </summary>
        public const int Bit0 = 0x00000001;

        /// <summary>
        /// Bit 1 mask value (0x00000002): 2.
        /// </summary>
        public const int Bit1 = 0x00000002;

        /// <summary>
        /// Bit 2 mask value (0x00000004): 4.
        /// </summary>
        public const int Bit2 = 0x00000004;

        /// <summary>
        /// Bit 3 mask value (0x00000008): 8.
        /// </summary>
        public const int Bit3 = 0x00000008;

        /// <summary>
        /// Bit 4 mask value (0x00000010): 16.
        /// </summary>
        public const int Bit4 = 0x00000010;

        /// <summary>
        /// Bit 5 mask value (0x00000020): 32.
        /// </summary>
        public const int Bit5 = 0x00000020;

        /// <summary>
        /// Bit 6 mask value (0x00000040): 64.
        /// </summary>
        public const int Bit6 = 0x00000040;

        /// <summary>
        /// Bit 7 mask value (0x00000080): 128.
        /// </summary>
        public const int Bit7 = 0x00000080;

        /// <summary>
        /// Bit 8 mask value (0x00000100): 256.
        /// </summary>
        public const int Bit8 = 0x00000100;

        /// <summary>
        /// Bit 9 mask value (0x00000200): 512.
        /// </summary>
        public const int Bit9 = 0x00000200;

        /// <summary>
        /// Bit 10 mask value (0x00000400): 1024.
        /// </summary>
        public const int Bit10 = 0x00000400;

        /// <summary>
        /// Bit 11 mask value (0x00000800): 2048.
        /// </summary>
        public const int Bit11 = 0x00000800;

        /// <summary>
        /// Bit 12 mask value (0x00001000): 4096.
        /// </summary>
        public const int Bit12 = 0x00001000;

        /// <summary>
        /// Bit 13 mask value (0x00002000): 8192.
        /// </summary>
        public const int Bit13 = 0x00002000;

        /// <summary>
        /// Bit 14 mask value (0x00004000): 16384.
        /// </summary>
        public const int Bit14 = 0x00004000;

        /// <summary>
        /// Bit 15 mask value (0x00008000): 32768.
        /// </summary>
        public const int Bit15 = 0x00008000;

        /// <summary>
        /// Bit 16 mask value (0x00010000): 65536.
        /// </summary>
        public const int Bit16 = 0x00010000;

        /// <summary>
        /// Bit 17 mask value (0x00020000): 131072.
        /// </summary>
        public const int Bit17 = 0x00020000;

        /// <summary>
        /// Bit 18 mask value (0x00040000): 262144.
        /// </summary>
        public const int Bit18 = 0x00040000;

        /// <summary>
        /// Bit 19 mask value (0x00080000): 524288.
        /// </summary>
        public const int Bit19 = 0x00080000;

        /// <summary>
        /// Bit 20 mask value (0x00100000): 1048576.
        /// </summary>
        public const int Bit20 = 0x00100000;

        /// <summary>
        /// Bit 21 mask value (0x00200000): 2097152.
        /// </summary>
        public const int Bit21 = 0x00200000;

        /// <summary>
        /// Bit 22 mask value (0x00400000): 4194304.
        /// </summary>
        public const int Bit22 = 0x00400000;

        /// <summary>
        /// Bit 23 mask value (0x00800000): 8388608.
        /// </summary>
        public const int Bit23 = 0x00800000;

        /// <summary>
        /// Bit 24 mask value (0x01000000): 16777216.
        /// </summary>
        public const int Bit24 = 0x01000000;

        /// <summary>
        /// Bit 25 mask value (0x02000000): 33554432.
        /// </summary>
        public const int Bit25 = 0x02000000;

        /// <summary>
        /// Bit 26 mask value (0x04000000): 67108864.
        /// </summary>
        public const int Bit26 = 0x04000000;

        /// <summary>
        /// Bit 27 mask value (0x08000000): 134217728.
        /// </summary>
        public const int Bit27 = 0x08000000;

        /// <summary>
        /// Bit 28 mask value (0x10000000): 268435456.
        /// </summary>
        public const int Bit28 = 0x10000000;

        /// <summary>
        /// Bit 29 mask value (0x20000000): 536870912.
        /// </summary>
        public const int Bit29 = 0x20000000;

        /// <summary>
        /// Bit 30 mask value (0x40000000): 1073741824.
        /// </summary>
        public const int Bit30 = 0x40000000;

        /// <summary>
        /// Bit 31 mask value (0x80000000): -2147483648.
        /// </summary>
        public const int Bit31 = unchecked((int)0x80000000);

        #endregion Bits

        #region Base 10

        /// <summary>
        /// Base 10: 10.
        /// </summary>
        public const int Base10 = 10;

        #endregion Base 10

        #region File locations and file names

        /// <summary>
        /// "ConversionTemplates" Conversion template directory.
        /// </summary>
        public const string ConversionTemplatesDir = @"ConversionTemplates";

        /// <summary>
        /// Search pattern to search conversion template files. A ".xml" suffix.
        /// </summary>
        public const string ConversionTemplatesDirSearchPattern = @"*" + FileExtensions.Xml;

        /// <summary>
        /// The conversion template schema directory: "Schemas".
        /// </summary>
        public const string ConversionTemplateSchemasDir = @"Schemas";

        /// <summary>
        /// Search pattern to search conversion template schema files.
        /// All files start with "<c>ConversionTemplate_V</c>" and have a ".xsd" suffix.
        /// </summary>
        public const string ConversionTemplateSchemasDirSearchPattern = @"ConversionTemplate_V*" + FileExtensions.Xsd;

        /// <summary>
        /// Conversion template schema file name: "<c>Schemas\ConversionTemplate.xsd</c>".
        /// </summary>
        public const string ConversionTemplateSchemaFileName = ConversionTemplateSchemasDir + @"\ConversionTemplate" + FileExtensions.Xsd;

        /// <summary>
        /// The conversion template transformations directory: "Transformations".
        /// </summary>
        public const string ConversionTemplateTransformationsDir = @"Transformations";

        /// <summary>
        /// Search pattern to search conversion template transformation files.
        /// All files start with "<c>ConversionTemplate</c>" and have a ".xslt" suffix.
        /// </summary>
        public const string ConversionTemplateTransformationsDirSearchPattern = @"ConversionTemplate*" + FileExtensions.Xslt;

        /// <summary>
        /// Conversion template transformation file name: "<c>Transformations\ConversionTemplates.xml</c>".
        /// </summary>
        public const string ConversionTemplateTransformationsFileName = ConversionTemplateTransformationsDir + @"\ConversionTemplates" + FileExtensions.Xml;

        /// <summary>
        /// Conversion template transformation schema file name: "<c>Schemas\Transformations.xsd</c>".
        /// </summary>
        public const string ConversionTemplateTransformationsSchemaFileName = ConversionTemplateSchemasDir + @"\Transformations" + FileExtensions.Xsd;

        /// <summary>
        /// "ReportTemplates" Report template directory.
        /// </summary>
        public const string ReportTemplateDir = @"ReportTemplates";

        /// <summary>
        /// "<c>report.xlsx</c>" standard reports.
        /// </summary>
        public const string StandardReportTemplateFileName = @"report" + FileExtensions.Xlsx;

        /// <summary>
        /// "<c>report with diagnostic data.xlsx</c>" diagnotic reports.
        /// </summary>
        public const string DiagnosticReportTemplateFileName = @"report with diagnostic data" + FileExtensions.Xlsx;

        /// <summary>
        /// "SettingNames" Setting name template directory.
        /// </summary>
        public const string SettingTemplateDir = @"SettingNames";

        /// <summary>
        /// Setting name template schema file name: "<c>Schemas\SettingNames.xsd</c>".
        /// </summary>
        public const string SettingTemplateSchemaFileName = ConversionTemplateSchemasDir + @"\SettingNames" + FileExtensions.Xsd;

        /// <summary>
        /// Unit Template file name: "<c>Units\Units.xml</c>".
        /// </summary>
        public const string UnitTemplateFileName = @"Units\Units" + FileExtensions.Xml;

        /// <summary>
        /// Unit template schema file name: "<c>Schemas\Units.xsd</c>".
        /// </summary>
        public const string UnitTemplateSchemaFileName = ConversionTemplateSchemasDir + @"\Units" + FileExtensions.Xsd;

        /// <summary>
        /// "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\eSetup VelraBex" registry key name.
        /// </summary>
        public const string VelraBexRegistryKeyName = @"HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\eSetup VelraBex";

        /// <summary>
        /// "Path" registry value name.
        /// </summary>
        public const string VelraBexRegistryValueName = @"Path";

        /// <summary>
        /// "eSetup VelraBex.exe" executable file name.
        /// </summary>
        public const string VelraBexExecutableFileName = @"eSetup VelraBex.exe";

        /// <summary>
        /// "DeviceLabel" directory relative to the %Appdata%\JaldeMex\eSetup VelraBex\ directory.
        /// </summary>
        public const string VelraBexDeviceLabelsDir = @"DeviceLabels";

        #endregion File locations and file names
    }
}
