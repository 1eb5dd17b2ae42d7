/*
 * Builds an XmlDocument in memory during traversal and writes it to disk only in SaveFile.
 * Subclasses supply the root structure, the SettingsRoot element for top-level content, and the
 * elements for groups and settings. This class places each one under its parent group's element,
 * found by GenericId in a dictionary filled as groups are exported. Item table templates that
 * subclasses register during traversal are collected by id and appended under a templates element
 * at the end of the root in FinishStructure. Every element and attribute name and text passes
 * through Conversion.MapProturaSymbolsToUnicode.
 */
using Melrovex;
using Melrovex.Common;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Settings.Export.XmlBased.Xml;
using Studio.Data.Model.Settings;

namespace Studio.Data.Facade.Settings.Export.XmlBased
{
    internal abstract class AbstractXmlBasedExporter : AbstractExporter
    {
        #region Protected fields

        #region SettingsRoot

        /// <summary>
        /// Read during traversal, after CreateDocumentRootStructure has run. It holds top-level
        /// content and is the fallback parent when a group has no registered element.
        /// </summary>
        protected abstract XmlElement SettingsRoot { get; }

        #endregion SettingsRoot

        #endregion Protected fields

        #region Private methods

        /// <summary>
        /// Called once in PrepareStructure; the returned element becomes the document root.
        /// </summary>
        protected abstract XmlElement CreateDocumentRootStructure();

        protected abstract XmlElement CreateGroupElement(ASettingsGroup group);

        /// <summary>
        /// May return null or an empty list, in which case nothing is appended for the setting.
        /// </summary>
        protected abstract List<XmlElement> CreateSettingElements(ExportableParameters parameters);

        /// <summary>
        /// Recreated by every PrepareStructure, so each export starts from an empty document and
        /// empty registries.
        /// </summary>
        private XmlDocument document;
        /// <summary>
        /// Keyed by GenericId; the first element registered for an id is kept.
        /// </summary>
        private Dictionary<int, XmlElement> registeredGroupElements;
        private Dictionary<string, XmlElement> registeredItemsConfigTableTemplateElements;

        #endregion Private methods

        #region Constructors

        public AbstractXmlBasedExporter(ExporterProperties properties)
            : base(properties)
        {
        }

        #endregion Constructors

        #region Abstract methods implementation

        protected override bool PrepareStructure()
        {
            this.document = new XmlDocument();
            this.registeredGroupElements = new Dictionary<int, XmlElement>();
            this.registeredItemsConfigTableTemplateElements = new Dictionary<string, XmlElement>();

            // <?xml version="1.0">
            this.document.AppendChild(this.CreateDocumentDeclaration());

            // The root is appended before the comment is inserted, because InsertBefore uses
            // DocumentElement as the reference node. The comment ends up between the declaration
            // and the root.
            this.document.AppendChild(this.CreateDocumentRootStructure());

            if (!string.IsNullOrEmpty(this.DocumentComment))
            {
                XmlComment comment = this.document.CreateComment(this.DocumentComment);
                document.InsertBefore(comment, this.document.DocumentElement);
            }

            return true;
        }

        protected override bool FinishStructure()
        {
            // Without registered templates, no templates element is written at all.
            if (this.registeredItemsConfigTableTemplateElements.Count == 0)
            {
                return true;
            }

            XmlElement templatesElement = this.CreateElement(XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Templates));
            XmlElement itemsConfigTableTemplatesElement = this.CreateElement(XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.ItemsTemplates));

            foreach (KeyValuePair<string, XmlElement> itemsConfigTableTemplatesPair in this.registeredItemsConfigTableTemplateElements)
            {
                itemsConfigTableTemplatesElement.AppendChild(itemsConfigTableTemplatesPair.Value);
            }

            templatesElement.AppendChild(itemsConfigTableTemplatesElement);

            // Templates go after all settings content, as the last child of the root.
            this.document.DocumentElement.AppendChild(templatesElement);

            return true;
        }

        /// <summary>
        /// Exports ASettingsGroup to XML
        /// </summary>
        protected override void ExportSettingGroup(ASettingsGroup parent, ASettingsGroup group)
        {
            // appends group element to hierarchy
            XmlElement element = this.CreateGroupElement(group);

            // Top-level groups and groups whose parent was never registered are appended under
            // SettingsRoot.
            XmlElement parentElement = this.FindParentElement(parent);
            parentElement.AppendChild(element);

            // registers group element
            this.RegisterGroupElement(group, element);
            // Registration comes before the children are exported, so their FindParentElement
            // lookups find this element.
            for (int i = 0; i < group.Count; i++)
            {
                this.ExportSettingElement(group, group.GetChild(i));
            }
        }

        /// <summary>
        /// Creates list of XML elements for the given exportable setting.
        /// </summary>
        protected override void ExportSingleSetting(ASettingsGroup parent, IExportableSetting setting)
        {
            // The parameters are passed on unchecked; CreateSettingElements receives whatever
            // ExportParameters returns, including null.
            List<XmlElement> elements = this.CreateSettingElements(setting.ExportParameters());
            if (elements != null && elements.Count > 0)
            {
                XmlElement parentElement = this.FindParentElement(parent);
                this.AppendChildElements(parentElement, elements);
            }
        }

        protected override bool SaveFile()
        {
            try
            {
                // The whole document is written in one pass as UTF-8 with four-space indentation.
                // The writer is disposed on both the success and the failure path, and a failure
                // is logged and reported as false.
                using (XmlTextWriter writer = new XmlTextWriter(properties.OutputFilePath, Encoding.UTF8))
                {
                    writer.Formatting = Formatting.Indented;
                    writer.Indentation = 4;
                    this.document.Save(writer);
                    return true;
                }
            }
            catch (Exception ex)
            {
                this.ExceptionOnExport(ex);
            }
            return false;
        }

        #endregion Abstract methods implementation

        #region Private methods

        private XmlDeclaration CreateDocumentDeclaration()
        {
            // Version 1.0 with no encoding or standalone attribute.
            return this.document.CreateXmlDeclaration("1.0", null, null);
        }

        /// <summary>
        /// Empty by default, which suppresses the comment; subclasses override it to add one.
        /// </summary>
        protected virtual string DocumentComment
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Example: a setting whose parent group has GenericId 7 lands under the element registered
        /// for 7; if 7 was never registered, it lands under SettingsRoot.
        /// </summary>
        private XmlElement FindParentElement(ASettingsGroup group)
        {
            if (group == null)
            {
                return this.SettingsRoot;
            }

            int settingGroupUniqeId = GetSettingGroupUniqeId(group);
            if (!this.registeredGroupElements.ContainsKey(settingGroupUniqeId))
            {
                return this.SettingsRoot;
            }

            return this.registeredGroupElements[settingGroupUniqeId];
        }

        /// <summary>
        /// A second group with the same GenericId keeps pointing at the first group's element, so
        /// children of either group are placed there.
        /// </summary>
        private void RegisterGroupElement(ASettingsGroup group, XmlElement groupElement)
        {
            int settingGroupUniqeId = GetSettingGroupUniqeId(group);
            if (this.registeredGroupElements.ContainsKey(settingGroupUniqeId))
            {
                return;
            }

            this.registeredGroupElements.Add(settingGroupUniqeId, groupElement);
        }

        /// <summary>
        /// Templates are keyed by id so that a template shared by many settings is written once.
        /// Callers can test IsItemsTableTemplateElementRegistered first to avoid building it again.
        /// </summary>
        protected void RegisterItemsTableTemplateElement(string id, XmlElement itemsConfigTableTemplate)
        {
            if (this.IsItemsTableTemplateElementRegistered(id))
            {
                return;
            }
            this.registeredItemsConfigTableTemplateElements.Add(id, itemsConfigTableTemplate);
        }

        protected bool IsItemsTableTemplateElementRegistered(string id)
        {
            return this.registeredItemsConfigTableTemplateElements.ContainsKey(id);
        }

        protected int GetSettingGroupUniqeId(ASettingsGroup group)
        {
            return group.GenericId;
        }

        /// <summary>
        /// Numeric text is rewritten with a point separator, so "3,0" becomes "3". Other text,
        /// including null, is returned unchanged.
        /// </summary>
        protected string TransformValue(string value)
        {
            double convertedValue;
            if (!this.TryConvertToDouble(value, out convertedValue))
            {
                return value;
            }
            return convertedValue.ToString(this.numberFormatInfo);
        }

        /// <summary>
        /// True when any one of the four Undefined flags is set, not only when all of them are.
        /// </summary>
        protected bool HasUndefinedValue(ExportableParameters parameters)
        {
            return ((parameters.Attributes & SettingAttributes.Undefined) == SettingAttributes.Undefined) ||
                   ((parameters.Attributes & SettingAttributes.UndefinedMin) == SettingAttributes.UndefinedMin) ||
                   ((parameters.Attributes & SettingAttributes.UndefinedMax) == SettingAttributes.UndefinedMax) ||
                   ((parameters.Attributes & SettingAttributes.UndefinedStep) == SettingAttributes.UndefinedStep);
        }

        protected XmlAttribute CreateAttribute(string name)
        {
            return CreateAttribute(name, string.Empty);
        }

        /// <summary>
        /// Values are joined with single spaces: {"a", "b"} gives "a b".
        /// </summary>
        protected XmlAttribute CreateAttribute(string name, string[] values)
        {
            string value = string.Join(" ", values);
            return CreateAttribute(name, value);
        }
        
        /// <summary>
        /// A null or empty value leaves the attribute without text, so it is written as an empty
        /// attribute.
        /// </summary>
        protected XmlAttribute CreateAttribute(string name, string value)
        {
            XmlAttribute newattribute = document.CreateAttribute(Conversion.MapProturaSymbolsToUnicode(name));
            if (!string.IsNullOrEmpty(value))
            {
                newattribute.InnerText = Conversion.MapProturaSymbolsToUnicode(value);
            }
            return newattribute;
        }

        protected XmlElement CreateElement(string name, XmlAttribute attribute)
        {
            return CreateElement(name, string.Empty, attribute);
        }

        /// <summary>
        /// A null attribute produces a plain element instead of a list holding a null entry.
        /// </summary>
        protected XmlElement CreateElement(string name, string value, XmlAttribute attribute)
        {
            if (attribute != null)
            {
                return CreateElement(name, value, new List<XmlAttribute>() { attribute });
            }
            return CreateElement(name, value);
        }

        protected XmlElement CreateElement(string name, List<XmlAttribute> attributes)
        {
            return CreateElement(name, string.Empty, attributes);
        }

        /// <summary>
        /// Null entries in the list are skipped.
        /// </summary>
        protected XmlElement CreateElement(string name, string value, List<XmlAttribute> attributes)
        {
            XmlElement newElement = CreateElement(name, value);
            if (attributes != null)
            {
                foreach (XmlAttribute attribute in attributes)
                {
                    if (attribute != null)
                    {
                        newElement.SetAttributeNode(attribute);
                    }
                }
            }
            return newElement;
        }

        protected XmlElement CreateElement(string name)
        {
            return CreateElement(name, string.Empty);
        }
        
        /// <summary>
        /// Every element overload ends here. An empty value leaves the element without a text node.
        /// </summary>
        protected XmlElement CreateElement(string name, string value)
        {
            XmlElement newElement = this.document.CreateElement(Conversion.MapProturaSymbolsToUnicode(name));
            if (!string.IsNullOrEmpty(value))
            {
                newElement.InnerText = Conversion.MapProturaSymbolsToUnicode(value);
            }
            return newElement;
        }

        /// <summary>
        /// Children are appended in list order; they must come from this document, as those built
        /// by CreateElement do.
        /// </summary>
        protected void AppendChildElements(XmlElement parent, List<XmlElement> children)
        {
            foreach (XmlElement child in children)
            {
                parent.AppendChild(child);
            }
        }

        #endregion Private methods
    }
}
