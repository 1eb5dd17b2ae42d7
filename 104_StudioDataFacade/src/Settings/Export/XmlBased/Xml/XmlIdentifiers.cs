/*
 * Maps the XML markup, setting-type and setting-attribute enums to the fixed strings used as
 * element and attribute names in the XML export. It also holds the XML declaration and schema
 * constants. Each mapping is a plain switch, and any enum value without a case gives an empty
 * string rather than throwing.
 */
using System;
using System.Text;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xml
{
    /// <summary>
    /// Holds only static members; no instance state is used.
    /// </summary>
    class XmlIdentifiers
    {
        #region Internal methods

        /// <summary>
        /// Markup names use PascalCase and match the enum member names one to one. The exception is
        /// XmlSchemaNamespace, which maps to the "xmlns:xsi" prefix declaration; the
        /// XmlSchemaNamespace field supplies its namespace URI. A markup type with no case gives an
        /// empty name, so the caller may write an element or attribute with no name.
        /// </summary>
        internal static string GetMarkupIdentifier(XmlMarkupType markupType)
        {
            switch (markupType)
            {
                case XmlMarkupType.XmlSet:
                    return "XmlSet";
                case XmlMarkupType.XmlSchemaNamespace:
                    return "xmlns:xsi";
                case XmlMarkupType.Version:
                    return "Version";
                case XmlMarkupType.Device:
                    return "Device";
                case XmlMarkupType.Type:
                    return "Type";
                case XmlMarkupType.ModelNumber:
                    return "ModelNumber";
                case XmlMarkupType.DataModel:
                    return "DataModel";
                case XmlMarkupType.Protocol:
                    return "Protocol";
                case XmlMarkupType.Settings:
                    return "Settings";
                case XmlMarkupType.IncludedReadonly:
                    return "IncludedReadonly";
                case XmlMarkupType.IncludedHidden:
                    return "IncludedHidden";
                case XmlMarkupType.HexadecimalAddressFormat:
                    return "HexadecimalAddressFormat";
                case XmlMarkupType.Group:
                    return "Group";
                case XmlMarkupType.Name:
                    return "Name";
                case XmlMarkupType.Parameter:
                    return "Parameter";
                case XmlMarkupType.Column:
                    return "Column";
                case XmlMarkupType.Row:
                    return "Row";
                case XmlMarkupType.ValuePresentation:
                    return "ValuePresentation";
                case XmlMarkupType.Value:
                    return "Value";
                case XmlMarkupType.Min:
                    return "Min";
                case XmlMarkupType.Max:
                    return "Max";
                case XmlMarkupType.Step:
                    return "Step";
                case XmlMarkupType.Unit:
                    return "Unit";
                case XmlMarkupType.Items:
                    return "Items";
                case XmlMarkupType.Item:
                    return "Item";
                case XmlMarkupType.Index:
                    return "Index";
                case XmlMarkupType.Visible:
                    return "Visible";
                case XmlMarkupType.ValueItem:
                    return "ValueItem";
                case XmlMarkupType.ValueItems:
                    return "ValueItems";
                case XmlMarkupType.Operator:
                    return "Operator";
                case XmlMarkupType.Class:
                    return "Class";
                case XmlMarkupType.State:
                    return "State";
                case XmlMarkupType.IsReadonly:
                    return "IsReadonly";
                case XmlMarkupType.IsHidden:
                    return "IsHidden";
                case XmlMarkupType.DefaultValue:
                    return "DefaultValue";
                case XmlMarkupType.Id:
                    return "Id";
                case XmlMarkupType.RefId:
                    return "RefId";
                case XmlMarkupType.Templates:
                    return "Templates";
                case XmlMarkupType.ItemsTemplates:
                    return "ItemsTemplates";
                case XmlMarkupType.ItemsConfigTableTemplate:
                    return "ItemsConfigTableTemplate";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Type names are the enum member names in camelCase; for example, ConfigurationTable
        /// becomes "configurationTable". Undefined has its own name, "undefined", while an unlisted
        /// value gives an empty string, so the two cases stay distinct in the output.
        /// </summary>
        internal static string GetTypeSettingIdentifier(Studio.Data.Model.Settings.SettingType settingType)
        {
            switch (settingType)
            {
                case Studio.Data.Model.Settings.SettingType.AnalogueDateTime:
                    return "analogueDateTime";
                case Studio.Data.Model.Settings.SettingType.AnalogueEvent:
                    return "analogueEvent";
                case Studio.Data.Model.Settings.SettingType.AnalogueFloatingPoint:
                    return "analogueFloatingPoint";
                case Studio.Data.Model.Settings.SettingType.AnalogueInteger:
                    return "analogueInteger";
                case Studio.Data.Model.Settings.SettingType.AnalogueIpAddress:
                    return "analogueIpAddress";
                case Studio.Data.Model.Settings.SettingType.BinaryFlags:
                    return "binaryFlags";
                case Studio.Data.Model.Settings.SettingType.Complex:
                    return "complex";
                case Studio.Data.Model.Settings.SettingType.ConfigurationTable:
                    return "configurationTable";
                case Studio.Data.Model.Settings.SettingType.DnpProcedure:
                    return "dnpProcedure";
                case Studio.Data.Model.Settings.SettingType.Logic:
                    return "logic";
                case Studio.Data.Model.Settings.SettingType.Procedure:
                    return "procedure";
                case Studio.Data.Model.Settings.SettingType.Reset:
                    return "reset";
                case Studio.Data.Model.Settings.SettingType.SelectionTable:
                    return "selectionTable";
                case Studio.Data.Model.Settings.SettingType.TableEvent:
                    return "tableEvent";
                case Studio.Data.Model.Settings.SettingType.Text:
                    return "text";
                case Studio.Data.Model.Settings.SettingType.Undefined:
                    return "undefined";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Matches the whole attribute value against single members. A value made by combining
        /// several flags falls to the default case and returns an empty string, unless it happens
        /// to equal one of the listed members. Callers with combined attributes have to test and
        /// convert each flag separately.
        /// </summary>
        internal static string GetSettingAttributesIdentifier(Studio.Data.Model.Settings.SettingAttributes settingAttributes)
        {
            switch (settingAttributes)
            {
                case Studio.Data.Model.Settings.SettingAttributes.AddressCell:
                    return "addressCell";
                case Studio.Data.Model.Settings.SettingAttributes.AlwaysVisible:
                    return "alwaysVisible";
                case Studio.Data.Model.Settings.SettingAttributes.Blocked:
                    return "blocked";
                case Studio.Data.Model.Settings.SettingAttributes.BreakerControlCell:
                    return "breakerControlCell";
                case Studio.Data.Model.Settings.SettingAttributes.Excluded:
                    return "excluded";
                case Studio.Data.Model.Settings.SettingAttributes.FNumberCell:
                    return "fNumberCell";
                case Studio.Data.Model.Settings.SettingAttributes.NotMeasured:
                    return "notMeasured";
                case Studio.Data.Model.Settings.SettingAttributes.OrderNumberCell:
                    return "orderNumberCell";
                case Studio.Data.Model.Settings.SettingAttributes.Overflowed:
                    return "overflowed";
                case Studio.Data.Model.Settings.SettingAttributes.PasswordCell:
                    return "passwordCell";
                case Studio.Data.Model.Settings.SettingAttributes.SettingTransferCell:
                    return "settingTransferCell";
                case Studio.Data.Model.Settings.SettingAttributes.SoftwareVersionCell:
                    return "softwareVersionCell";
                case Studio.Data.Model.Settings.SettingAttributes.TestVisible:
                    return "testVisible";
                case Studio.Data.Model.Settings.SettingAttributes.Undefined:
                    return "undefined";
                default:
                    return string.Empty;
            }
        }

        #endregion

        #region Internal fields

        /// <summary>
        /// XmlVersion and Encoding are the values for the XML declaration.
        /// </summary>
        internal static readonly string XmlVersion = "1.0";
        internal static readonly string Encoding = "UTF-8";
        /// <summary>
        /// Namespace URI written as the value of the "xmlns:xsi" attribute.
        /// </summary>
        internal static readonly string XmlSchemaNamespace = "http://www.w3.org/2001/XMLSchema-instance";
        /// <summary>
        /// Format version of the exported XML settings document, separate from the XML language
        /// version above.
        /// </summary>
        internal static readonly string SchemaVersion = "1.1";

        #endregion
    }
}
