/*
 * Maps an XML resource element to properties for XmlSerializer, storing scalar settings as
 * attributes and child collections as arrays. The program list is serialized under the element
 * name Pous. InputDevice and OutputDevice find devices by exact name and are excluded from XML.
 * CopyTo and Clone copy parts of the structure, sharing some collections by reference and cloning
 * others.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Linq;

namespace DataModel.ISaGRAF.Models
{
    [XmlRoot("Resource")]
    public class ResourceFileStructure : ICloneable
    {
        [XmlAttribute]
        public string FileVersion { get; set; }
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public int ResourceNb { get; set; }
        [XmlAttribute]
        public Guid ElementGuid { get; set; }
        [XmlAttribute]
        public string Address { get; set; }
        [XmlAttribute]
        public string Comment { get; set; }
        [XmlAttribute]
        public string SingleTextLine { get; set; }
        [XmlAttribute]
        public bool GenDebugInfo { get; set; }
        [XmlAttribute]
        public string Password { get; set; }
        [XmlAttribute]
        public bool ReadOnly { get; set; }
        [XmlAttribute]
        public string UsePrjPassword { get; set; }
        [XmlAttribute]
        public string Code { get; set; }
        [XmlElement]
        public object Properties { get; set; }
        /// <summary>
        /// XmlArray("Pous") maps the Pous element in the XML to the Diagrams property.
        /// </summary>
        [XmlArray("Pous")]
        public List<Program> Diagrams { get; set; }
        [XmlArray]
        public List<Variable> GlobalVars { get; set; }
        [XmlArray]
        public List<object> ExportedGroups { get; set; }
        [XmlArray]
        public List<object> ImportedGroups { get; set; }
        [XmlArray]
        public List<object> Groups { get; set; }
        /// <summary>
        /// Only the item name is set, so each entry is written as a Device element inside a Devices
        /// element.
        /// </summary>
        [XmlArrayItem("Device")]
        public List<IsaGrafDevice> Devices { get; set; }
        [XmlArray]
        public List<object> NetworkParameterValues { get; set; }

        /// <summary>
        /// Gives null when no device has this exact name. It throws if Devices is null.
        /// </summary>
        [XmlIgnore]
        public IsaGrafDevice InputDevice => Devices.FirstOrDefault(device => device.Name == "sm_inbool");
        [XmlIgnore]
        public IsaGrafDevice OutputDevice => Devices.FirstOrDefault(device => device.Name == "sm_outbool");

        /// <summary>
        /// Assigns six collection and property references onto other; the scalar attributes,
        /// GlobalVars and Devices are left unchanged. Both objects then share these lists.
        /// </summary>
        public void CopyTo(ResourceFileStructure other)
        {
            other.Properties = Properties;
            other.Diagrams = Diagrams;
            other.ExportedGroups = ExportedGroups;
            other.ImportedGroups = ImportedGroups;
            other.Groups = Groups;
            other.NetworkParameterValues = NetworkParameterValues;
        }
        /// <summary>
        /// MemberwiseClone copies the scalar attributes. Diagrams, GlobalVars and Devices become
        /// new lists of cloned elements, while the group lists, network parameters and Properties
        /// stay shared with the source. A null list among the three cloned ones makes Select throw.
        /// </summary>
        public object Clone()
        {
            var resourceFileClone = MemberwiseClone() as ResourceFileStructure;

            resourceFileClone.Diagrams = Diagrams.Select(diagram => diagram.Clone() as Program).ToList();
            resourceFileClone.GlobalVars = GlobalVars.Select(variable => variable.Clone() as Variable).ToList();
            resourceFileClone.ExportedGroups = ExportedGroups;
            resourceFileClone.ImportedGroups = ImportedGroups;
            resourceFileClone.Groups = Groups;
            resourceFileClone.NetworkParameterValues = NetworkParameterValues;
            resourceFileClone.Devices = Devices.Select(device => device.Clone() as IsaGrafDevice).ToList();
            resourceFileClone.Properties = Properties;
            return resourceFileClone;
        }
    }
}
