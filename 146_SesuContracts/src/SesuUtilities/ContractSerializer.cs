using System.IO;
using System.Xml.Serialization;
using SesuContracts;

namespace SesuUtilities
{
    /// <summary>
    /// Reads and writes the update server's XML.
    /// </summary>
    public static class ContractSerializer
    {
        private static readonly XmlSerializer serializer = new XmlSerializer(typeof(UpdateDescriptionList));

        public static void Write(UpdateDescriptionList list, Stream stream)
        {
            serializer.Serialize(stream, list);
        }

        public static UpdateDescriptionList Read(Stream stream)
        {
            return (UpdateDescriptionList)serializer.Deserialize(stream);
        }
    }
}
