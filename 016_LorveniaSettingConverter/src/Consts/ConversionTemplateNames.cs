using System;
using System.Xml.Linq;

namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// The names used in the ConversionTemplate.xml files.
    /// </summary>
    public static class ConversionTemplateNames
    {
        /// <summary>
        /// XML schema prefix: "<c>xmlns</c>".
        /// </summary>
        public const string XmlSchemaPrefix = "xmlns";

        /// <summary>
        /// XML schema instance prefix: "<c>xsi</c>".
        /// </summary>
        public const string XmlSchemaInstancePrefix = "xsi";

        /// <summary>
        /// XML schema instance target namespace "<c>http://www.w3.org/2001/XMLSchema-instance</c>".
        /// </summary>
        public const string XmlSchemaInstanceNamespace = @"http://www.w3.org/2001/XMLSchema-instance";

        /// <summary>
        /// XML schema definition prefix: "<c>xsd</c>".
        /// </summary>
        public const string XmlSchemaDefinitionPrefix = "xsd";

        /// <summary>
        /// XML schema definition target namespace "<c>http://www.w3.org/2001/XMLSchema</c>".
        /// </summary>
        public const string XmlSchemaDefinitionNamespace = @"http://www.w3.org/2001/XMLSchema";

        /// <summary>
        /// XML schema location prefix: "<c>schemaLocation</c>".
        /// </summary>
        public const string XmlSchemaLocationPrefix = "schemaLocation";

        /// <summary>
        /// XML schema location: "..\Schemas\ConversionTemplate.xsd" file.
        /// </summary>
        public const string XmlSchemaLocation = @"..\Schemas\ConversionTemplate.xsd";

        /// <summary>
        /// Default version: "1.0".
        /// </summary>
        public const string DefaultVersion = @"1.0";

        /// <summary>
        /// Default date: "2021-11-01".
        /// </summary>
        public const string DefaultDate = @"2021-11-01";

        /// <summary>
        /// Default description: "Conversion template".
        /// </summary>
        public const string DefaultDescription = @"Conversion template";

        /// <summary>
        /// Template schema version element name.
        /// </summary>
        public const string TemplateSchemaVersion = "schemaVersion";

        /// <summary>
        /// Template schema version default value: "1.5".
        /// </summary>
        public const string TemplateSchemaVersionDefaultValue = @"1.5";

        /// <summary>
        /// Rule local name: "rule".
        /// </summary>
        public const string RuleLocalName = "rule";

        /// <summary>
        /// Rule table local name: "ruleTable".
        /// </summary>
        public const string RuleTableLocalName = "ruleTable";

        #region Element names

        /// <summary>
        /// Target namespace Uri: "<c>http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate</c>".
        /// </summary>
        public static XNamespace TargetNamespace = @"http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate";

        #region "template" element and its sub elements

        /// <summary>
        /// "template" element.
        /// Schema element name: "template".
        /// </summary>
        public static XName Template = TargetNamespace + "template";

        #region "configuration" sub element and its sub elements

        /// <summary>
        /// "configuration" sub element.
        /// Schema element name: "configuration".
        /// </summary>
        public static XName Configuration = TargetNamespace + "configuration";

        /// <summary>
        /// "version" element of "configuration".
        /// Schema element name: "version".
        /// </summary>
        public static XName ConfigurationVersion = TargetNamespace + "version";

        /// <summary>
        /// "date" element of "configuration".
        /// Schema element name: "date".
        /// </summary>
        public static XName ConfigurationDate = TargetNamespace + "date";

        /// <summary>
        /// "se-approval" element of "configuration".
        /// Schema element name: "se-approval".
        /// </summary>
        public static XName ConfigurationSEApproval = TargetNamespace + "se-approval";

        /// <summary>
        /// "description" element of "configuration".
        /// Schema element name: "description".
        /// </summary>
        public static XName ConfigurationDescription = TargetNamespace + "description";

        /// <summary>
        /// "input" element of "configuration".
        /// Schema element name: "input".
        /// </summary>
        public static XName ConfigurationInput = TargetNamespace + "input";

        /// <summary>
        /// "output" element of "configuration".
        /// Schema element name: "output".
        /// </summary>
        public static XName ConfigurationOutput = TargetNamespace + "output";

        /// <summary>
        /// "devices" element of "configuration".
        /// Schema element name: "devices".
        /// </summary>
        public static XName ConfigurationDevices = TargetNamespace + "devices";

        /// <summary>
        /// "device" element of "devices".
        /// Schema element name: "device".
        /// </summary>
        public static XName ConfigurationDevice = TargetNamespace + "device";

        /// <summary>
        /// "model" element.
        /// Schema element name: "model".
        /// </summary>
        public static XName ConfigurationDeviceModel = TargetNamespace + "model";

        /// <summary>
        /// "firmware" element.
        /// Schema element name: "firmware".
        /// </summary>
        public static XName ConfigurationDeviceFirmware = TargetNamespace + "firmware";

        #endregion "configuration" sub element and its sub elements

        /// <summary>
        /// "variables" sub element.
        /// Schema element name: "variables".
        /// </summary>
        public static XName Variables = TargetNamespace + "variables";

        /// <summary>
        /// "variable" element.
        /// Schema element name: "variable".
        /// </summary>
        public static XName Variable = TargetNamespace + "variable";

        /// <summary>
        /// "settings" sub element.
        /// Schema element name: "settings".
        /// </summary>
        public static XName Settings = TargetNamespace + "settings";

        /// <summary>
        /// "setting" element.
        /// Schema element name: "setting".
        /// </summary>
        public static XName Setting = TargetNamespace + "setting";

        /// <summary>
        /// "matrices" sub element.
        /// Schema element name: "matrices".
        /// </summary>
        public static XName Matrices = TargetNamespace + "matrices";

        /// <summary>
        /// "matrix" element.
        /// Schema element name: "matrix".
        /// </summary>
        public static XName Matrix = TargetNamespace + "matrix";

        /// <summary>
        /// Schema element name: "id".
        /// </summary>
        public static XName Id = TargetNamespace + "id";

        /// <summary>
        /// Schema element name: "name".
        /// </summary>
        public static XName Name = TargetNamespace + "name";

        /// <summary>
        /// Schema element name: "fullName".
        /// </summary>
        public static XName FullName = TargetNamespace + "fullName";

        /// <summary>
        /// Schema element name: "notes".
        /// </summary>
        public static XName Notes = TargetNamespace + "notes";

        /// <summary>
        /// Schema element name: "ruleHitPolicy".
        /// </summary>
        public static XName RuleHitPolicy = TargetNamespace + "ruleHitPolicy";

        /// <summary>
        /// "rules" sub element.
        /// Schema element name: "rules".
        /// </summary>
        public static XName Rules = TargetNamespace + "rules";

        /// <summary>
        /// "rule" element.
        /// Schema element name: "rule".
        /// </summary>
        public static XName Rule = TargetNamespace + "rule";

        /// <summary>
        /// "ruleTable" element.
        /// Schema element name: "ruleTable".
        /// </summary>
        public static XName RuleTable = TargetNamespace + "ruleTable";

        /// <summary>
        /// "row" element of "ruleTable".
        /// Schema element name: "row".
        /// </summary>
        public static XName RuleTableRow = TargetNamespace + "row";

        /// <summary>
        /// "rule subset" element description.
        /// Schema element name: "description".
        /// </summary>
        public static XName RuleSubsetDescription = TargetNamespace + "description";

        /// <summary>
        /// "type" element in "rule" or "ruleTable"
        /// Schema element name: "type".
        /// </summary>
        public static XName RuleType = TargetNamespace + "type";

        /// <summary>
        /// Schema element name: "condition".
        /// </summary>
        public static XName RuleCondition = TargetNamespace + "condition";

        /// <summary>
        /// Schema element name: "result".
        /// </summary>
        public static XName RuleResult = TargetNamespace + "result";

        /// <summary>
        /// Schema element name: "resultIndex".
        /// </summary>
        public static XName RuleResultIndex = TargetNamespace + "resultIndex";

        /// <summary>
        /// Schema element name: "comment".
        /// </summary>
        public static XName RuleComment = TargetNamespace + "comment";

        /// <summary>
        /// Schema element name: "notes".
        /// </summary>
        public static XName RuleNotes = TargetNamespace + "notes";

        /// <summary>
        /// "connection" sub element.
        /// Schema element name: "connection".
        /// </summary>
        public static XName RuleConnection = TargetNamespace + "connection";

        /// <summary>
        /// "input" element of "connection".
        /// Schema element name: "input".
        /// </summary>
        public static XName RuleConnectionInput = TargetNamespace + "input";

        /// <summary>
        /// "output" element of "connection".
        /// Schema element name: "output".
        /// </summary>
        public static XName RuleConnectionOutput = TargetNamespace + "output";

        /// <summary>
        /// "type" element of "connection".
        /// Schema element name: "type".
        /// </summary>
        public static XName RuleConnectionType = TargetNamespace + "type";

        #endregion "template" element and its sub elements

        #endregion Element names
    }
}
