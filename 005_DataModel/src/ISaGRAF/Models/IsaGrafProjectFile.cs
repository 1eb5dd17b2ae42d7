using System.Collections.Generic;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models 
{
    /// <summary>
    /// For ISaGRAF Project.xml
    /// Contains some main properties for the project solution.
    /// </summary>
    [XmlRoot("Project")]
    public class IsaGrafProjectFile
    {

        [XmlAttribute]
        public string Name { get; set; }
        
        [XmlAttribute]
        public string SingleTextLine { get; set; }

        /// <summary>
        /// Not part of the XML; set by the reader to the path the file was loaded from.
        /// </summary>
        [XmlIgnore]
        public string FileName { get; set; }

        [XmlArrayItem("Configuration")]
        public List<IsaGrafConfigurationElement> Configurations { get; set; }
    }
}
