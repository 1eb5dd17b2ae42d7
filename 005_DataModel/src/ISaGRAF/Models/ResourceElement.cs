/*
 * Holds a resource's Name and ElementGuid, both mapped to XML attributes.
 */
using System;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models 
{
    public class ResourceElement
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public Guid ElementGuid { get; set; }
    }
}
