/*
 * Maps one XML variable element to attributes for XmlSerializer. Clone uses MemberwiseClone; since
 * every member is a string or an int, the copy shares no mutable state with the source.
 */
using System;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    public class Variable : ICloneable
    {
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public string Comment { get; set; }
        [XmlAttribute]
        public string Address { get; set; }
        [XmlAttribute]
        public string Alias { get; set; }
        [XmlAttribute]
        public int StringSize { get; set; }
        [XmlAttribute]
        public string DataType { get; set; }
        [XmlAttribute]
        public string InitialValue { get; set; }
        [XmlAttribute]
        public string Modifier { get; set; }
        [XmlAttribute]
        public string Kind { get; set; }
        [XmlAttribute]
        public string AccessRights { get; set; }
        [XmlAttribute]
        public string RetainFlags { get; set; }
        [XmlAttribute]
        public string CommentFields { get; set; }
        [XmlAttribute]
        public int Attributes { get; set; }
        [XmlAttribute]
        public string GroupName { get; set; }
        public object Clone() => MemberwiseClone();
    }
}
