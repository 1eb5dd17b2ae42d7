namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// File extension constants.
    /// </summary>
    public static class FileExtensions
    {
        /// <summary>
        /// EPZ file extension: "<c>.epz</c>".
        /// </summary>
        public const string Epz = @".epz";

        /// <summary>
        /// RPG file extension: "<c>.rpg</c>".
        /// </summary>
        public const string Rpg = @".rpg";

        /// <summary>
        /// VF2 file extension: "<c>.vf2</c>".
        /// </summary>
        public const string Vf2 = @".vf2";

        /// <summary>
        /// Excel XLSX file extension: "<c>.xlsx</c>".
        /// </summary>
        public const string Xlsx = @".xlsx";

        /// <summary>
        /// XML file extension: "<c>.xml</c>".
        /// </summary>
        public const string Xml = @".xml";

        /// <summary>
        /// XSD schema file extension: "<c>.xsd</c>".
        /// </summary>
        public const string Xsd = @".xsd";

        /// <summary>
        /// XLSLT XML transformation file extension: "<c>.xslt</c>".
        /// </summary>
        public const string Xslt = @".xslt";

        /// <summary>
        /// Standard report file extension: "<c>.report.xlsx</c>".
        /// </summary>
        public const string StandardReport = @".report" + Xlsx;

        /// <summary>
        /// Diagnostic report file extension: "<c>.report.diagnostics.xlsx</c>".
        /// </summary>
        public const string DiagnosticReport = @".report.diagnostics" + Xlsx;

        /// <summary>
        /// Diagnostics XLSX file extension: "<c>.diagnostics.xlsx</c>".
        /// </summary>
        public const string DiagnosticsXlsx = @".diagnostics" + Xlsx;

        /// <summary>
        /// Dump CSV file extension: "<c>.dump.csv</c>".
        /// </summary>
        public const string DumpCsv = @".dump.csv";

        /// <summary>
        /// Dump setting tree TXT file extension: "<c>.dump.setting.tree.txt</c>".
        /// </summary>
        public const string DumpSettingTree = @".dump.setting.tree.txt";

        /// <summary>
        /// Settings unit test data file extension for file names that contain "<c>Settings</c>": "<c>.ut.settings.txt</c>".
        /// </summary>
        public const string DumpSettingsUnitTestData = @".ut.settings.txt";

        /// <summary>
        /// Settings unit test data file exytension for file names that contain "<c>Report Settings</c>": "<c>.ut.settings.report.txt</c>".
        /// </summary>
        public const string DumpSettingsReportUnitTestData = @".ut.settings.report.txt";

        /// <summary>
        /// IDs table file extension: "<c>.dump.table.ids.csv</c>".
        /// </summary>
        public const string DumpTableIds = @".dump.table.ids.csv";

        /// <summary>
        /// Names table file extension: "<c>.dump.table.names.csv</c>".
        /// </summary>
        public const string DumpTableNames = @".dump.table.names.csv";
    }
}
