namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// The values of the ConversionTemplate.xml files.
    /// </summary>
    public static class ConversionTemplateConsts
    {
        #region Variables

        /// <summary>
        /// General/Setting identifier prefix: "VARS".
        /// </summary>
        public const string SettingIdPrefix = "VARS";

        /// <summary>
        /// Variables group: "VARS".
        /// </summary>
        public const string VariablesGroup = SettingIdPrefix;

        /// <summary>
        /// Variables product: "Variables".
        /// </summary>
        public const string Product = "Variables";

        #endregion Variables

        #region Wildcards

        /// <summary>
        /// Single character wildcard: "<c>?</c>"
        /// </summary>
        public const string SingleCharWildcard = @"\?";

        /// <summary>
        /// Single character wildcard in RegEx: "<c>.</c>".
        /// </summary>
        public const string SingleCharWildcardInRegex = @".";

        /// <summary>
        /// Mutliple character wildcard: "<c>*</c>".
        /// </summary>
        public const string MultipleCharWildcard = @"\*";

        /// <summary>
        /// Mutliple character wildcard in RegEx: "<c>.*</c>".
        /// </summary>
        public const string MultipleCharWildcardInRegex = @".*";

        #endregion Wildcards
    }
}
