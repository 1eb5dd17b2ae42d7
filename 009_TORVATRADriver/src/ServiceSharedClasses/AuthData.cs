using System;
using System.Xml;

namespace TORVATRA.Driver.ServiceSharedClasses
{
    /// <summary>
    /// Credentials of a data-model server; handed from the clients to the service and saved with the server data.
    /// </summary>
    [Serializable]
    public abstract class AuthData : ICloneable
    {
        public abstract object Clone();

        /// <summary>
        /// Writes the credentials as one element named after the kind; secrets are written encrypted.
        /// </summary>
        public abstract void CustomWriteToXml(XmlWriter writer);

        /// <summary>
        /// Reads the element the reader stands on, as written by CustomWriteToXml; null for an unknown element.
        /// </summary>
        public static AuthData CustomReadFromXml(XmlReader reader)
        {
            switch (reader.Name)
            {
                case StdAuthData.ElementName:
                    return new StdAuthData(Decrypt(reader.GetAttribute("Username")), Decrypt(reader.GetAttribute("Password")));
                case OAuth2WithJWTData.ElementName:
                    return new OAuth2WithJWTData(Decrypt(reader.GetAttribute("Token")));
                default:
                    return null;
            }
        }

        protected static string Encrypt(string text)
        {
            return string.IsNullOrEmpty(text) ? string.Empty : Encryption.Rijndael.Encrypt(text, Encryption.Rijndael.EncryptionMethod.AESProvider);
        }

        private static string Decrypt(string text)
        {
            return string.IsNullOrEmpty(text) ? string.Empty : Encryption.Rijndael.Decrypt(text, Encryption.Rijndael.EncryptionMethod.AESProvider);
        }
    }
}
