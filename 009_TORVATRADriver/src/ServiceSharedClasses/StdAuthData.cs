using System;
using System.Xml;

namespace TORVATRA.Driver.ServiceSharedClasses
{
    /// <summary>
    /// User name and password of a data-model server (FTP, HTTP or a shared folder).
    /// </summary>
    [Serializable]
    public class StdAuthData : AuthData
    {
        internal const string ElementName = "StdAuth";

        public StdAuthData(string username, string password)
        {
            Username = username;
            Password = password;
        }

        public string Username { get; set; }

        public string Password { get; set; }

        public override object Clone()
        {
            return new StdAuthData(Username, Password);
        }

        public override void CustomWriteToXml(XmlWriter writer)
        {
            writer.WriteStartElement(ElementName);
            writer.WriteAttributeString("Username", Encrypt(Username));
            writer.WriteAttributeString("Password", Encrypt(Password));
            writer.WriteEndElement();
        }
    }
}
