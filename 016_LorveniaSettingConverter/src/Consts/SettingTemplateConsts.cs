/*
 * XML element names, namespace and schema location for reading and writing setting-name template
 * files, plus the text used for bit values. Every member is a compile-time constant, so any code
 * that builds or parses a template through them shares one spelling of each name. Renaming a value
 * here changes what that code looks for, and template files that use the old spelling would stop
 * matching. Many local names repeat across contexts, such as "id", "name", "settings" and "value",
 * so an element is identified by its name together with its parent, not by its name alone.
 */
#region ========================================================================= USING =====================================


#endregion

namespace Lorvenia.SettingConverter.Consts
{
    public static class SettingTemplateConsts
    {
        #region TEMPLATE FILE - XML ELEMENTS AND ATTRIBUTES
        /// <summary>
        /// Namespace the template elements are qualified with; the local names below identify
        /// elements only together with it.
        /// </summary>
        public const string TargetNamespace = "http://www.vendor.example/LORVENIA/SettingConverter/SettingNames";

        public const string XmlSchemaInstancePrefix = "xsi";
        public const string XmlSchemaInstanceNamespace = "http://www.w3.org/2001/XMLSchema-instance";
        /// <summary>
        /// Despite its name, this holds the local attribute name "schemaLocation", which is used
        /// with the xsi prefix above, not a prefix itself.
        /// </summary>
        public const string XmlSchemaLocationPrefix = "schemaLocation";
        /// <summary>
        /// Verbatim string, so the backslash is literal and this is a Windows-style relative path
        /// to the schema.
        /// </summary>
        public const string XmlSchemaLocation = @"Schemas\SettingNames.xsd";

        public const string TemplateElement = "template";

        /// <summary>
        /// The configuration section names a devices list whose device entries carry a model and a
        /// firmware element.
        /// </summary>
        public const string ConfigurationElement = "configuration";
        public const string ConfigurationDevicesElement = "devices";
        public const string ConfigurationDeviceElement = "device";
        public const string ConfigurationDeviceModelElement = "model";
        public const string ConfigurationDeviceFirmwareElement = "firmware";

        public const string SettingsElement = "settings";
        public const string GroupElement = "group";
        public const string GroupNameElement = "name";
        public const string GroupNamesElement = "names";
        public const string GroupNamesIdElement = "id";
        public const string GroupNamesItemsElement = "items";

        /// <summary>
        /// Same local name as SettingsElement, so the top-level settings element and a group's
        /// settings child differ only by their parent.
        /// </summary>
        public const string GroupSettingsElement = "settings";
        public const string GroupSubgroupsElement = "groups";
        public const string SettingElement = "setting";
        public const string SettingIdElement = "id";
        /// <summary>
        /// Has the same value as MatrixItemConvertible, so settings and matrix items use one
        /// "convertible" name.
        /// </summary>
        public const string SettingConvertible = "convertible";
        public const string SettingNameElement = "name";

        public const string SettingValueElement = "value";

        public const string MatricesElement = "matrices";
        public const string MatrixElement = "matrix";
        public const string MatrixIdElement = "id";
        public const string MatrixNameElement = "name";
        public const string MatrixLabelElement = "label";
        public const string MatrixItemConvertible = "convertible";
        public const string MatrixInputsCategoryElement = "inputsCategory";
        public const string MatrixInputsCategoryIdElement = "id";
        public const string MatrixInputsCategoryNameElement = "name";
        public const string MatrixInputElement = "input";
        public const string MatrixInputIdElement = "id";
        public const string MatrixInputCategoryIdElement = "categoryId";
        public const string MatrixInputNameElement = "name";
        public const string MatrixOutputsCategoryElement = "outputsCategory";
        public const string MatrixOutputsCategoryIdElement = "id";
        public const string MatrixOutputsCategoryNameElement = "name";
        public const string MatrixOutputElement = "output";
        public const string MatrixOutputIdElement = "id";
        public const string MatrixOutputCategoryIdElement = "categoryId";
        public const string MatrixOutputNameElement = "name";
        public const string MatrixConnectionElement = "connection";
        public const string MatrixConnectionInputIdElement = "inputId";
        public const string MatrixConnectionOutputIdElement = "outputId";

        /// <summary>
        /// One element name per value kind, including "unknown"; the element that appears tells
        /// which kind of value is stored.
        /// </summary>
        public const string ValueUnknownElement = "unknown";
        public const string ValueIntElement = "int";
        public const string ValueUIntElement = "uint";
        public const string ValueDoubleElement = "double";
        public const string ValueEnumElement = "enum";
        public const string ValueRadioElement = "radio";
        public const string ValueCheckElement = "check";
        /// <summary>
        /// Equal to MatrixElement, so a matrix value element and a matrix definition element share
        /// the name "matrix".
        /// </summary>
        public const string ValueMatrixElement = "matrix";
        public const string ValueTextElement = "text";
        public const string ValueDateTimeElement = "datetime";
        public const string ValueBitElement = "bit";
        public const string ValueBitMaskElement = "bitmask";

        /// <summary>
        /// Item entries pair a key with a value, and their "value" name is also used by
        /// SettingValueElement and ValueBitValueElement.
        /// </summary>
        public const string ValueItemElement = "item";
        public const string ValueItemKeyElement = "key";
        public const string ValueItemValueElement = "value";

        /// <summary>
        /// A bit value is described by a base, an index and a value child.
        /// </summary>
        public const string ValueBitBaseElement = "base";
        public const string ValueBitIndexElement = "index";
        public const string ValueBitValueElement = "value";

        /// <summary>
        /// Bit states are written as the text "1" and "0", not as numbers.
        /// </summary>
        public const string BitOn = "1";
        public const string BitOff = "0";

        public const string ValueUnitElement = "unit";
        public const string ValueUnitSymbolElement = "symbol";
        public const string ValueUnitIdElement = "id";
        #endregion
    }
}
