/*
 * Maps an XML Summary element to its version and project file attributes and a root element.
 * PathToFile is kept in memory only.
 */
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    [XmlRoot("Summary")]
    public class SummaryFile
    {
        [XmlIgnore]
        public string PathToFile { get; set; }
        [XmlAttribute]
        public int Version { get; set; }
        [XmlAttribute]
        public string ProjectFile { get; set; }
        [XmlElement]
        public object RootElement { get; set; }
    }
}
