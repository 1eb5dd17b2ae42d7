using System.Xml.Serialization;

namespace Lorvenia.Data.Schemas.ConversionTemplates
{
    /// <summary>
    /// The conversion template document (root element).
    /// </summary>
    [XmlRoot(Namespace = "http://www.vendor.example/LORVENIA/SettingConverter/ConversionTemplate", IsNullable = false)]
    public class template
    {
    }
}
