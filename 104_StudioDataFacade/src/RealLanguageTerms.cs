namespace Studio.Data.Facade
{
    /// <summary>
    /// Keys of the language texts the workers show, each named as its key.
    /// </summary>
    public static class RealLanguageTerms
    {
        public const string AddingAFile = "AddingAFile";
        public const string CannotCreateANewFile = "CannotCreateANewFile";
        public const string CannotFindAnyDataModelForSpecifiedModel = "CannotFindAnyDataModelForSpecifiedModel";
        public const string CreatingFile = "CreatingFile";
        public const string DeviceModel = "DeviceModel";
        public const string File = "File";
        public const string FileInitialization = "FileInitialization";
        public const string NoMatchingICDTemplateCanBeFoundForGivenParameters = "NoMatchingICDTemplateCanBeFoundForGivenParameters";
        public const string OpeningSettingsFile = "OpeningSettingsFile";
        public const string PrepareToPrinting = "PrepareToPrinting";
        public const string SoftwareReference = "SoftwareReference";
        public const string UseTheDataModelManagerToObtainTheLatestDataModelForTheDeviceFromTheInternet = "UseTheDataModelManagerToObtainTheLatestDataModelForTheDeviceFromTheInternet";
    }
}
