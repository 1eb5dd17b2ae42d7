using System.Xml;


namespace TORVATRA.Configuration
{
    /// <summary>
    /// This interface provides means that the implementing class can 
    /// Write its content into an XML file.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Xml")]
    interface IXmlWritable
    {
        /// <summary>
        /// Write content of the deriving class into the XML
        /// </summary>
        /// <param name="writer">The XML where the object should write to.</param>
        void WriteToXml(XmlWriter writer);
    }
}
