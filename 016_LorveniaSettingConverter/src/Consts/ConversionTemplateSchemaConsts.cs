namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// The constants of the ConversionTemplate_V1.5.xsd XSD file.
    /// </summary>
    public static class ConversionTemplateSchemaConsts
    {
        /// <summary>
        /// Target namespace: "<c>http://www.w3.org/2001/XMLSchema</c>".
        /// </summary>
        public const string TargetNamespace = @"http://www.w3.org/2001/XMLSchema";

        /// <summary>
        /// Schema element name: "<c>schema</c>".
        /// </summary>
        public const string SchemaElement = @"schema";

        /// <summary>
        /// Schema version attribute name: "<c>version</c>".
        /// </summary>
        public const string SchemaVersionAttribute = @"version";
    }
}
