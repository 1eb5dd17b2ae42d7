namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// File constants.
    /// </summary>
    public static class FileConsts
    {
        /// <summary>
        /// The semicolon '<c>;</c>' separator used in CSV files.
        /// </summary>
        public const char CsvSeparator = ';';
    }
}
