using System.Xml.Serialization;

namespace Lorvenia.Data.Schemas.ConversionTemplates
{
    /// <summary>
    /// One setting of a conversion template with its rules.
    /// </summary>
    [XmlType(Namespace = "http://www.vendor.example/LORVENIA/SettingConverter/ConversionTemplate")]
    public class setting
    {
    }
}
