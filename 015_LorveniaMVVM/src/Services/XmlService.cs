using System.IO;
using System.Xml.Serialization;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    /// <summary>
    /// Reads and writes objects as XML (XmlSerializer), in files or strings.
    /// </summary>
    public class XmlService : IXmlService
    {
        public T Load<T>(string filePath)
        {
            using (var stream = File.OpenRead(filePath))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(stream);
            }
        }

        public void Save<T>(T value, string filePath)
        {
            using (var stream = File.Create(filePath))
            {
                new XmlSerializer(typeof(T)).Serialize(stream, value);
            }
        }

        public string Serialize<T>(T value)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }

        public T Deserialize<T>(string text)
        {
            using (var reader = new StringReader(text))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }
    }
}
