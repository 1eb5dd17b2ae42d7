/*
 * Describes one external input reference of an IED and writes it in two ways. One is an ExtRef
 * element whose attributes depend on the SCL edition. The other is a GooseInput element for a
 * private section carrying the subscription details. In both writers the first character of the
 * internal address chooses analog or boolean handling. IsFullyConfigured reports whether the
 * reference is in use and names its source down to the DO.
 */
using System.Xml;

namespace DataModel.iec61850
{
    public class ExtRef : SCLNode
    {
        #region Enums

        /// <summary>
        /// NONE is -1 and is never written as serviceType; the other values are numbered 0 to 3 in
        /// declared order.
        /// </summary>
        public enum ServiceType
        {
            NONE = -1,
            Poll,
            Report,
            GOOSE,
            SMV
        }

        #endregion

        #region Constructors

        public ExtRef() { }

        #endregion

        #region Properties

        public bool InUse { get; set; }
        public string IedName { get; set; }
        public string LdInst { get; set; }
        public string LnPrefix { get; set; }
        public string LnClass { get; set; }
        public string LnInst { get; set; }
        public string DoName { get; set; }
        public string DaName { get; set; }
        public string IntAddress { get; set; }
        public string Desc { get; set; }
        public int DestMACIdx { get; set; }
        public string DestMAC { get; set; }
        public int AppID { get; set; }
        public int ConfRev { get; set; }
        public int EntryIdx { get; set; }
        public string GooseID { get; set; }
        public int GooseIDIdx { get; set; }
        public int BitIdx { get; set; }
        public int SupervisionGrpIdx { get; set; }
        public string SupervisionGrp { get; set; }
        public string Encoded { get; set; }
        public bool IsStatusOk { get; set; }
        /// <summary>
        /// Defaults to GOOSE, so above Edition 1 a new reference writes serviceType GOOSE unless
        /// this is changed.
        /// </summary>
        public ServiceType ServType { get; set; } = ServiceType.GOOSE;

        #endregion

        #region Methods

        /// <summary>
        /// Prefix and DA name are not required; every other address part and the InUse flag must be
        /// set.
        /// </summary>
        public bool IsFullyConfigured()
        {
            if (!InUse || IedName == null || LdInst == null || LnClass == null || LnInst == null || DoName == null)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Method to write extra data to a private section
        /// </summary>

        public void WritePrivateXML(XmlWriter writer, int index, SCLSettings settings)
        {
            writer.WriteStartElement("GooseInput");
            // This indexes the first character directly, so it needs a non-empty IntAddress. An
            // address starting with 'A' is analog; anything else is boolean.
            if (IntAddress[0] == 'A')
            {
                writer.WriteAttributeString("type", "analog");
            }
            else
            {
                writer.WriteAttributeString("type", "boolean");
            }
            // The index comes from the caller, not from EntryIdx or any other field of this
            // object.
            writer.WriteAttributeString("index", index.ToString());
            writer.WriteAttributeString("inUse", (InUse ? "true" : "false"));
            if (DestMAC != null)
            {
                writer.WriteAttributeString("mac", DestMAC);
            }
            writer.WriteAttributeString("appID", AppID.ToString());
            writer.WriteAttributeString("confRev", ConfRev.ToString());
            writer.WriteAttributeString("entryIdx", EntryIdx.ToString());
            writer.WriteAttributeString("bitIdx", BitIdx.ToString());
            if (GooseID != null)
            {
                writer.WriteAttributeString("gooseID", GooseID);
            }
            // Writes the numeric group index; the SupervisionGrp string is not written.
            writer.WriteAttributeString("supervGrp", SupervisionGrpIdx.ToString());
            writer.WriteEndElement();
        }

        /// <summary>
        /// Method to write XML data
        /// </summary>
        /// <param name="writer">XmlWriter object</param>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("ExtRef");
            if (settings.Edition == SCLSettings.Edition1)
            {
                // Required mandatory attributes. Strings "?" are used as placeholders to signal to IET600 that this value is not defined.
                writer.WriteAttributeString("iedName", "?");
                writer.WriteAttributeString("ldInst", "?");
                // Uses the same 'A' rule as the private section but guards against a null or empty
                // address, which falls back to GGIO. lnInst is written as an empty string.
                writer.WriteAttributeString("lnClass", !string.IsNullOrEmpty(IntAddress) && IntAddress[0] == 'A' ? "MMXU" : "GGIO");
                writer.WriteAttributeString("lnInst", "");
                writer.WriteAttributeString("doName", "?");
            }
            //No daName attribute because of restricted word support above Edition 1.
            if (IntAddress != null)
            {
                // Appends the encoded part after a colon when one is present; for example,
                // IntAddress "A3" with Encoded "x" gives "A3:x".
                writer.WriteAttributeString("intAddr", (Encoded == null ? IntAddress : IntAddress + ":" + Encoded));
            }
            if (settings.Edition != SCLSettings.Edition1 && Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            if (settings.Edition != SCLSettings.Edition1 && ServType != ServiceType.NONE)
            {
                writer.WriteAttributeString("serviceType", ServType.ToString());
            }
            writer.WriteEndElement();
        }
        #endregion
    }
}
