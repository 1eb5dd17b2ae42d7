/*
 * Holds one source's id, address, protocol, auth data and name, and gives it a custom XML form.
 * The constructors pass the address through Pathing.GetUNCPath and can take the protocol as text
 * or enum. WriteXml emits Id, Address, Protocol, the auth block and Name, encrypting Address and
 * Protocol. ReadXml matches elements by name and decrypts those two, and sends any other start
 * element to AuthData.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.ServiceClasses
{
    [Serializable]
    public class SourceData : IEquatable<SourceData>,IXmlSerializable
    { 
        #region Declaration
        public String Id { get; set; }
        public String Address { get; set; }
        public SourceTypeEnum Protocol { get; set; }
        public AuthData AuthObject { get; set; }
        public String Name { get; set; }
        #endregion

        #region Constructor
        public SourceData(String id, String address, AuthData authObj, SourceTypeEnum protocol, String name)
            : this(id, address, authObj, protocol)
        {
            Name = name;
        }
        /// <summary>
        /// Protocol text is matched case-insensitively; unrecognised or null text yields
        /// SourceTypeEnum.None instead of throwing.
        /// </summary>
        public SourceData(String id, String address, AuthData authObj, String protocol, String name)
        {
            Name = name;
            Id = id;
            Address = Pathing.GetUNCPath(address);
            AuthObject = authObj;

            SourceTypeEnum protocolEnum;

            if (Enum.TryParse(protocol, true, out protocolEnum))
            {
                Protocol = protocolEnum;
            }
            else
            {
                Protocol = SourceTypeEnum.None;
            }
        }
        /// <summary>
        /// Name stays null with this overload.
        /// </summary>
        public SourceData(String id, String address, AuthData authObj, SourceTypeEnum protocol)
        {
            Id = id;
            Address = Pathing.GetUNCPath(address);
            AuthObject = authObj;
            Protocol = protocol;
        }
        private SourceData()
        {
            //only called by the deserializer
        }
        #endregion

        #region Methods

        //compare id
        public bool Equals(SourceData serverData)
        {
            // Equality rests on Id alone, so two instances with empty Ids are never equal, even
            // when they are the same object.
            if (String.IsNullOrEmpty(Id))
                return false;

            if (serverData == null)
                return false;

            if (String.IsNullOrEmpty(serverData.Id))
                return false;

            // Ordinal, case-sensitive comparison: "a1" and "A1" are different sources.
            return Id.Equals(serverData.Id);
        }

        public Object Clone()
        {
            // AuthObject is cloned so the copy does not share the original's auth instance;
            // Address passes through GetUNCPath again in the constructor.
            return new SourceData(this.Id, this.Address, (this.AuthObject.Clone() as AuthData), this.Protocol, this.Name);
        }
        #region IXmlSerializable methods

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(System.Xml.XmlReader reader)
        {
            reader.MoveToContent();
            // The wrapper's depth marks which end tag closes this object, so nested auth elements
            // do not stop the loop early.
            int depth = reader.Depth;
            if (reader.IsEmptyElement)
            {
                // An empty wrapper is consumed and every property keeps its default.
                reader.Read();
                return;
            }
            while (reader.Read())
            {
                reader.MoveToContent();
                if (reader.NodeType == XmlNodeType.EndElement && reader.Depth == depth)
                {
                    // The reader is stepped past the closing tag so the caller continues at the
                    // next sibling.
                    reader.Read();
                    break;
                }
                if (reader.IsStartElement())
                {
                    switch (reader.Name)
                    {
                        case "Id":
                            this.Id = reader.ReadString();
                            break;
                        case "Address":
                            // Address is decrypted with the same method WriteXml encrypts it with,
                            // and is not normalised through GetUNCPath here.
                            this.Address = (TORVATRA.Driver.Encryption.Rijndael.Decrypt(reader.ReadString(), Encryption.Rijndael.EncryptionMethod.AESProvider));
                            break;
                        case "Protocol":
                            // Enum.Parse throws on an unknown protocol name, unlike the string
                            // constructor's fallback to None.
                            this.Protocol = (SourceTypeEnum)Enum.Parse(typeof(SourceTypeEnum), TORVATRA.Driver.Encryption.Rijndael.Decrypt(reader.ReadString(), Encryption.Rijndael.EncryptionMethod.AESProvider), true);
                            break;
                        case "Name":
                            this.Name = (reader.ReadString());
                            break;
                        default:
                            // Any unrecognised start element is taken as the auth block, and only
                            // the first one is read.
                            if (this.AuthObject == null)
                                AuthObject = AuthData.CustomReadFromXml(reader);
                            break;
                    }

                }
            }
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteElementString("Id", this.Id);
            writer.WriteElementString("Address", TORVATRA.Driver.Encryption.Rijndael.Encrypt(this.Address, Encryption.Rijndael.EncryptionMethod.AESProvider));
            writer.WriteElementString("Protocol", TORVATRA.Driver.Encryption.Rijndael.Encrypt(this.Protocol.ToString(), Encryption.Rijndael.EncryptionMethod.AESProvider));
            // The auth block sits between Protocol and Name, so ReadXml reaches it through the
            // default branch.
            AuthObject.CustomWriteToXml(writer);
            writer.WriteElementString("Name", this.Name);
        }
        #endregion
        #endregion
    }
}
