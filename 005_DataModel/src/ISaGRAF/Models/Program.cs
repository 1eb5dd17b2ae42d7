/*
 * Plain XML-serialized record of a program entry: name, GUID, language and flags are all stored as
 * attributes, and the record can be copied.
 */
using System;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    public class Program: ICloneable
    {
        /// <summary>
        /// 对应于Program(FBD).xml中的Name属性
        /// </summary>
        [XmlAttribute]
        public string Name { get; set; }


        /// <summary>
        /// 对应于Program(FBD).xml中的ElementGuid属性
        /// </summary>
        [XmlAttribute]
        public Guid ElementGuid { get; set; }


        /// <summary>
        /// 对应于Program(FBD).xml中的Language属性
        /// </summary>
        [XmlAttribute]
        public string Language { get; set; }


        /// <summary>
        /// 对应于Program(FBD).xml中的CustomFbd属性
        /// </summary>
        [XmlAttribute]
        public int CustomFbd { get; set; }


        /// <summary>
        /// 对应于Program(FBD).xml中的Is1499属性
        /// </summary>
        [XmlAttribute]
        public bool Is1499 { get; set; }

        /// <summary>
        /// MemberwiseClone gives a shallow copy; because every member is a string or a value type,
        /// the copy shares nothing that can be changed through the original.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
