using System;
using System.Xml.Serialization;

namespace SesuContracts
{
    /// <summary>
    /// One update as the update server sends it (XML).
    /// </summary>
    public class UpdateDescription
    {
        [XmlAttribute] public string Id;
        [XmlAttribute] public string ProductCode;
        [XmlAttribute] public string ProductVersion;
        [XmlAttribute] public string ProductName;
        /// <summary>
        /// LCID of the update's language; 0 serves every language.
        /// </summary>
        [XmlAttribute] public int Lcid;
        [XmlAttribute] public string Severity;
        [XmlAttribute] public string UpdateType;
        [XmlAttribute] public DateTime AvailabilityDate;
        [XmlAttribute] public string AdditionalInstallInstructions;
        [XmlAttribute] public bool IsMultiPlatform;
        [XmlAttribute] public string DownloadAddress;
        [XmlAttribute] public long DownloadSize;
        public string Title;
        public string AdditionalInfoUri;
    }
}
