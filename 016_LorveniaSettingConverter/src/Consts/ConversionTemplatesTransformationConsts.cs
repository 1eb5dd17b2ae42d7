namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// The constants of the ConversionTemplates.xml XML files.
    /// </summary>
    public static class ConversionTemplatesTransformationConsts
    {
        /// <summary>
        /// Target namespace: "<c>http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate/Transformations</c>".
        /// </summary>
        public const string TargetNamespace = @"http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate/Transformations";

        /// <summary>
        /// Schema element name: "<c>template</c>".
        /// </summary>
        public const string TemplateElement = @"template";

        /// <summary>
        /// Schema element name: "<c>transformations</c>".
        /// </summary>
        public const string TransformationsElement = @"transformations";

        /// <summary>
        /// Schema element name: "<c>transformation</c>".
        /// </summary>
        public const string TransformationElement = @"transformation";

        /// <summary>
        /// Schema element name: "<c>version</c>".
        /// </summary>
        public const string VersionElement = @"version";

        /// <summary>
        /// Schema element name: "<c>stylesheet</c>".
        /// </summary>
        public const string StylesheetElement = @"stylesheet";
    }
}
