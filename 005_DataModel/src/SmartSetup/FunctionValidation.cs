using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// Является наиболее приоритетным правилом 
    /// (если нет совпадения с указанной моделью или указанным ордеркодом или указанной минимальной версией, 
    /// значения из этой функции записывать запрещено, даже если они указаны в другом правиле)
    /// </summary>
    public class FunctionValidation
    {
        /// <summary>
        /// All three attributes are kept as raw strings, and an absent attribute leaves its field
        /// null.
        /// </summary>
        [XmlAttribute("model")] public string Model;
        [XmlAttribute("ordercode")] public string OrderCode;
        [XmlAttribute("version")] public string Version;
    }
}
