/*
 * XmlSerializer mapping for a "Configuration" root element, with Name and SingleTextLine as
 * attributes and Resource as repeated child elements.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    public class IsaGrafConfigurationElement
    {
        [XmlAttribute("Name")]
        public string Name { get; set; }
        [XmlAttribute("ElementGuid")]
        public Guid ElementGuid { get; set; }
    }

    [XmlRoot("Configuration")]
    public class IsaGrafConfigurationFileStructure
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string SingleTextLine { get; set; }

        /// <summary>
        /// Items are typed as object, so each "Connection" under the "Connections" wrapper is read
        /// without a known structure.
        /// </summary>
        [XmlArray("Connections")]
        [XmlArrayItem("Connection")]
        public List<object> Connections { get; set; }

        [XmlElement]
        public List<ResourceElement> Resource { get; set; }

    }
}
