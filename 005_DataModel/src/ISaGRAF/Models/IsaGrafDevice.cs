/*
 * XML-serializable device description in which IsaGrafDevice holds an IOSymbols wrapper that lists
 * IOSymbol entries. Clone works down this chain: the device clones Symbols, and the wrapper builds
 * a new list of cloned symbols. Edits to a cloned device's list or to its symbols' fields
 * therefore leave the source untouched, while ChannelParameterInstances stays shared between
 * copies.
 */
using System;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.ISaGRAF.Models
{
    public class IOSymbol : ICloneable
    {
        [XmlAttribute]
        public int GainA { get; set; }
        [XmlAttribute]
        public int GainB { get; set; }
        [XmlAttribute]
        public int Offset { get; set; }
        [XmlAttribute]
        public int Order { get; set; }
        [XmlAttribute]
        public int GainAf { get; set; }
        [XmlAttribute]
        public int GainBf { get; set; }
        [XmlAttribute]
        public int OffsetF { get; set; }
        [XmlAttribute]
        public int PhysicalOrder { get; set; }

        [XmlAttribute]
        public string Alias { get; set; }
        [XmlAttribute]
        public string Comment { get; set; }
        [XmlAttribute]
        public string Address { get; set; }
        [XmlAttribute]
        public bool IsComplexMember { get; set; }
        [XmlAttribute]
        public string ConvFunctio { get; set; }
        [XmlAttribute]
        public string SymbolName { get; set; }


        /// <summary>
        /// Typed as object, so the element's contents are not bound to any known structure.
        /// </summary>
        [XmlElement]
        public object ChannelParameterInstances { get; set; }
        public object Clone()
        {
            var clone = MemberwiseClone() as IOSymbol;
            // MemberwiseClone has already copied this reference, so both symbols point to the same
            // ChannelParameterInstances object.
            clone.ChannelParameterInstances = this.ChannelParameterInstances;
            return clone;
        }
    }
    public class IOSymbols : ICloneable
    {
        [XmlAttribute]
        public bool AllIOSymbols { get; set; }

        /// <summary>
        /// Without a wrapper name, each list item is written as a direct "IOSymbol" child of the
        /// IOSymbols element.
        /// </summary>
        [XmlElement("IOSymbol")]
        public System.Collections.Generic.List<IOSymbol> IoSymbols { get; set; }
        public object Clone()
        {
            var clone = MemberwiseClone() as IOSymbols;
            // A new list holds a clone of each symbol. If IoSymbols is null, Select throws.
            clone.IoSymbols = this.IoSymbols.Select(item => item.Clone() as IOSymbol).ToList<IOSymbol>();
            return clone;
        }
    }
    public class IsaGrafDevice : ICloneable
    {
        [XmlAttribute]
        public string PackageName { get; set; }

        [XmlAttribute]
        public string DriverName { get; set; }

        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public int Index { get; set; }

        [XmlAttribute]
        public int NbChannels { get; set; }

        [XmlAttribute]
        public bool IsVirtual { get; set; }

        [XmlAttribute]
        public int Order { get; set; }

        [XmlAttribute]
        public string Alias { get; set; }

        [XmlAttribute]
        public string Comment { get; set; }

        [XmlElement("IOSymbols")]
        public IOSymbols Symbols { get; set; }

        public object Clone()
        {
            var clone = MemberwiseClone() as IsaGrafDevice;
            // Symbols must be set, or this call throws a NullReferenceException.
            clone.Symbols = this.Symbols.Clone() as IOSymbols;
            return clone;
        }
    }

}
