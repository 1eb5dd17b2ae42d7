/*
 * Gives derived classes XML persistence with XmlSerializer. A static Load reads a file into a
 * given type, and two Save overloads write either the instance itself or another object, both
 * creating the target directory first.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace TORVATRA.Driver.Common
{
    public abstract class SerializableObject
    {
		public static T Load<T>(string fileName) where T : SerializableObject, new()
        {
		    // Stays null when the file doesn't exist. DTDs are ignored and no resolver is set, so
		    // external references in the file are not fetched.
		    var result = default(T);
			if (File.Exists(fileName))
			{
				using (var stream = File.OpenRead(fileName))
				using (var reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
				{
					var serializer = new XmlSerializer(typeof(T));
					result = serializer.Deserialize(reader) as T;
				}
			}
            return result;
        }

        public void Save<T>(string fileName) where T : SerializableObject
        {
            // fileName needs a directory part, because a bare name yields an empty directory path,
            // which CreateDirectory rejects.
            if (!Directory.Exists(Path.GetDirectoryName(fileName)))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            }

			using (FileStream stream = new FileStream(fileName, FileMode.Create))
			{
				XmlSerializer serializer = new XmlSerializer(typeof (T));
				serializer.Serialize(stream, this);
			}
        }

		public void Save<T>(string fileName, T toSave) where T : SerializableObject
		{
			if (!Directory.Exists(Path.GetDirectoryName(fileName)))
			{
				Directory.CreateDirectory(Path.GetDirectoryName(fileName));
			}

			using (FileStream stream = new FileStream(fileName, FileMode.Create))
			{
				XmlSerializer serializer = new XmlSerializer(typeof (T));
				serializer.Serialize(stream, toSave);
			}
		}
	}
}
