/*
 * Stores string-to-bool pairs and reads or writes them as XML through IXmlSerializable. WriteXml
 * emits one item element per entry, holding a key and a value element, each filled by an
 * XmlSerializer; ReadXml consumes that same shape and adds each pair back into the dictionary.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace Studio.Settings
{
    /// <summary>
    /// Serializable dictionary class
    /// </summary>
    [XmlRoot("dictionary")]
    public class SerializableDictionary : Dictionary<string, bool>, IXmlSerializable
    {
        /// <summary>
        /// Get XML schema
        /// </summary>
        /// <returns> null </returns>
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Read from XML file
        /// </summary>
        /// <param name="reader"> The reader. </param>
        /// <exception cref="InvalidCastException"> </exception>
        public void ReadXml(XmlReader reader)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(string));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(bool));

            // Captured before Read, which moves past the start element; an empty wrapper has no
            // end element, so the early return skips the final ReadEndElement.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();

            if (wasEmpty)
            {
                return;
            }

            // Each pass consumes one item, stopping at the wrapper's end element.
            while (reader.NodeType != XmlNodeType.EndElement)
            {
                reader.ReadStartElement("item");

                reader.ReadStartElement("key");
                string key = (string)keySerializer.Deserialize(reader);
                reader.ReadEndElement();

                reader.ReadStartElement("value");
                bool value = (bool)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();

                // Add throws on a duplicate key, so repeated keys in the XML abort reading.
                this.Add(key, value);

                reader.ReadEndElement();
                // Skips whitespace between items so the NodeType check sees the next item or the
                // end element.
                reader.MoveToContent();
            }
            reader.ReadEndElement();
        }

        /// <summary>
        /// Write to XML file
        /// </summary>
        /// <param name="writer"> The writer. </param>
        public void WriteXml(XmlWriter writer)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(string));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(bool));

            // Writes only the items; the wrapper element is written by the caller.
            foreach (string key in this.Keys)
            {
                writer.WriteStartElement("item");

                writer.WriteStartElement("key");
                keySerializer.Serialize(writer, key);
                writer.WriteEndElement();

                writer.WriteStartElement("value");
                bool value = this[key];
                valueSerializer.Serialize(writer, value);
                writer.WriteEndElement();

                writer.WriteEndElement();
            }
        }
    }
}
