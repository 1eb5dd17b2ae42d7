using System.Collections.Generic;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// The cultures a smart-setup library has translation files for.
    /// </summary>
    public class FunctionsTranslationsCollection
    {
        [XmlElement("Culture")]
        public List<string> Cultures = new List<string>();

        public bool HasTranslations => Cultures.Count > 0;
    }
}
