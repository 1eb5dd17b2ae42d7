using System.Xml;
using System.Xml.Schema;

namespace Lorvenia.SettingConverter.Tools
{
    /// <summary>
    /// An XML reader that checks the file against the schema set while it is read; each
    /// schema error or warning goes to the handler.
    /// </summary>
    public static class XmlValidatedReader
    {
        public static XmlReader GetReader(string filePath, XmlSchemaSet schemaSet, ValidationEventHandler validationEventHandler)
        {
            XmlReaderSettings settings = new XmlReaderSettings
            {
                ValidationType = ValidationType.Schema,
                Schemas = schemaSet,
                ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings
            };
            settings.ValidationEventHandler += validationEventHandler;
            return XmlReader.Create(filePath, settings);
        }
    }
}
