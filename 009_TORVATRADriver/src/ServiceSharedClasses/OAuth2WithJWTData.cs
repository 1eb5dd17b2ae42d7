using System;
using System.Xml;

namespace TORVATRA.Driver.ServiceSharedClasses
{
    /// <summary>
    /// The JWT app settings (JSON) of a Box data-model server.
    /// </summary>
    [Serializable]
    public class OAuth2WithJWTData : AuthData
    {
        internal const string ElementName = "OAuth2WithJWT";

        public OAuth2WithJWTData(string token)
        {
            Token = token;
        }

        public string Token { get; set; }

        public override object Clone()
        {
            return new OAuth2WithJWTData(Token);
        }

        public override void CustomWriteToXml(XmlWriter writer)
        {
            writer.WriteStartElement(ElementName);
            writer.WriteAttributeString("Token", Encrypt(Token));
            writer.WriteEndElement();
        }
    }
}
