namespace Studio.Data.Facade
{
    /// <summary>
    /// Keys of the language texts the workers show, each named as its key.
    /// </summary>
    public static class AreLanguageTerms
    {
        public const string ExportFailed = "ExportFailed";
        public const string ExportSuccessful = "ExportSuccessful";
        public const string ExtractingDefaultSettingsFromDevice = "ExtractingDefaultSettingsFromDevice";
        public const string ExtractingSettingsFromDevice = "ExtractingSettingsFromDevice";
        public const string No = "No";
        public const string OperationFail = "OperationFail";
        public const string PathIsTooLong = "PathIsTooLong";
        public const string UserChoice = "UserChoice";
        public const string Yes = "Yes";
    }
}
