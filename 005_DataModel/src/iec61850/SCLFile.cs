/*
 * Reads parts of an IEC 61850 SCL XML document into an in-memory model and writes the model back
 * out as an SCL document. Reading starts with ReadDataTypeTemplates, which fills the shared
 * template store. ReadLN, ReadDAI and ReadSDI use that store to attach type objects while they
 * build a logical node's DOI, DAI and SDI tree. WriteXML picks one of two output paths from IsP3:
 * one builds the communication, IED and type sections from the model's subnetworks, IEDs and
 * in-use templates, the other copies the given template document section by section and patches
 * chosen attributes. Writers return int codes from ErrorCode, with zero meaning success, and most
 * catch their own exceptions, log them and return InvalidData.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Xml;
using VelraBex.Common;
using VelraBex.Common.Extensions;
using DataModel.G5.iec61850;
using VelraBex.Infrastructure.Enums;
using IED = DataModel.G5.iec61850.IED;

namespace DataModel.iec61850
{
    public class SCLFile
    {
        /// <summary>
        /// Cast to int, these are the writers' return codes; OK is 0, which is why callers test
        /// results against zero.
        /// </summary>
        public enum ErrorCode
        {
            OK,
            UnsupportedData,
            InvalidData
        }

        public enum Const
        {
            Ed1NameMaxLen = 65
        }

        public static readonly string PRIVATE_TYPE_PREFIX = "JaldeMex-VelraBex-";

        /// <summary>
        /// The edition number of the SCL model
        /// </summary>
        public string Edition { get; set; } = SCLSettings.Edition1;

        /// <summary>
        /// The revision letter of the SCL model (mot used in Edition 1)
        /// </summary>
        public int Revision { get; set; } = 1;

        /// <summary>
        /// The subnetworks of the SCL model
        /// </summary>
        public List<SubNetwork> SubNetworks { get; set; } = new List<SubNetwork>();

        /// <summary>
        /// The IEDs of the SCL model
        /// </summary>
        public List<G5.iec61850.IED> IEDs { get; set; } = new List<G5.iec61850.IED>();

        /// <summary>
        /// Selects the output path in WriteXML and the P3 variants of the GOOSE reception block
        /// written by InsertGooseReceptionDefinitions.
        /// </summary>
        public bool IsP3 { get; set; }

        /// <summary>
        /// Written into the swRev value of LN0 DOIs on the IsP3 path only; the other path uses the
        /// IED's own Version instead.
        /// </summary>
        public string ProgramVersion { get; set; }

        /// <summary>
        /// Consulted only by P3WriteIED, and only for editions other than Edition1, where it sets
        /// resvTms on ReportSettings.
        /// </summary>
        public bool RsrvTms { get; set; }

        /// <summary>
        /// Consulted only by P3WriteIED, and only for editions other than Edition1, where it sets
        /// owner on ReportSettings.
        /// </summary>
        public bool Owner { get; set; }

        /// <summary>
        /// The datatype templates - super set of IEDs's datatype templates
        /// </summary>
        protected DataTypeTemplates m_DataTypeTemplates;

        public SCLFile() { }

        /// <summary>
        /// The backing field stays null until ReadDataTypeTemplates runs. ReadLN, ReadDAI, ReadSDI
        /// and the IsP3 path of WriteXML all dereference it, so that call must come first.
        /// </summary>
        public DataTypeTemplates DataTypeTemplates => m_DataTypeTemplates;

        public void ReadSubNetworkName(XmlDocument doc)
        {
            // Takes the name of the first SubNetwork element anywhere in the document, matched by
            // local name so any namespace prefix works. That name goes to every entry of
            // SubNetworks, and with no such element every name becomes null.
            string name = (doc.SelectSingleNode("//*[local-name()='SubNetwork']") as XmlElement)?.GetAttribute("name");
            SubNetworks.ForEach(s => s.Name = name);
        }

        public void ReadIEDAttributes(XmlDocument doc)
        {
            // Only the first IED element is read and its values are copied onto every IED in the
            // list. A missing element yields nulls, while a missing attribute yields an empty
            // string from GetAttribute. nameof supplies the attribute names, so renaming these
            // locals changes what is read.
            var iedNode = doc.SelectSingleNode("//*[local-name()='IED']") as XmlElement;
            string manufacturer = iedNode?.GetAttribute(nameof(manufacturer));
            string configVersion = iedNode?.GetAttribute(nameof(configVersion));
            IEDs.ForEach(i =>
            {
                i.Manufacturer = manufacturer;
                i.ConfigVersion = configVersion;
            });
        }

        public bool ReadDataTypeTemplates(XmlDocument doc)
        {
            // A fresh store replaces any earlier one before reading, so after a failed read the
            // field still points at the new store; the bool returned is Read's result.
            m_DataTypeTemplates = new DataTypeTemplates();
            return m_DataTypeTemplates.Read(doc);
        }

        public LN ReadLN(XmlDocument doc, string lnName)
        {
            string lnPrefix, lnClass, lnInst;

            // LN.ParseName splits a full logical-node name into prefix, class and instance for the
            // XPath overload; a name it cannot parse gives null.
            if (!LN.ParseName(lnName, out lnPrefix, out lnClass, out lnInst))
            {
                return null;
            }

            return ReadLN(doc, lnPrefix, lnClass, lnInst);
        }

        public LN ReadLN(XmlDocument doc, string lnPrefix, string lnClass, string lnInst)
        {
            // Builds an XPath query by local name, so namespace prefixes in the document don't
            // matter, and reads the single match.
            string WQ = null;

            // LLN0 is looked up by its LN0 element alone, so prefix and instance are ignored for
            // it.
            if (lnClass == "LLN0")
            {
                WQ = string.Format("//*[local-name()='LN0']");
            }
            else
            {
                // Without a prefix the query has no prefix condition. An LN with any prefix but
                // the same class and instance then also matches and can raise the count above one.
                if (lnPrefix == null)
                {
                    WQ = string.Format("//*[local-name()='LN' and @lnClass='{0:s}' and @inst='{1:s}']", lnClass, lnInst);
                }
                else
                {
                    WQ = string.Format("//*[local-name()='LN' and @prefix='{0:s}' and @lnClass='{1:s}' and @inst='{2:s}']", lnPrefix, lnClass, lnInst);
                }
            }

            var nodes = doc.SelectNodes(WQ);

            if (nodes.Count != 1)
            {
                return null;  // Node must be found, only one
            }

            return ReadLN(nodes[0]);
        }

        /// <summary>
        /// Builds an LN from one LN or LN0 element. prefix and desc are optional, while a missing
        /// lnClass, inst or lnType returns null. Each DOI child, with its DAI and SDI descendants,
        /// is added in document order. Any child that fails to read makes the whole result null
        /// rather than a partial node.
        /// </summary>
        public LN ReadLN(XmlNode node)
        {
            var ln = new LN();

            XmlAttribute att = node.Attributes["prefix"];

            if (att != null)
            {
                ln.LnPrefix = att.Value;
            }

            att = node.Attributes["lnClass"];

            if (att == null)
            {
                return null;
            }

            ln.LnClass = att.Value;

            att = node.Attributes["inst"];

            if (att == null)
            {
                return null;
            }

            ln.LnInst = att.Value;

            att = node.Attributes["lnType"];

            if (att == null)
            {
                return null;
            }

            ln.LnType = att.Value;

            att = node.Attributes["desc"];

            if (att != null)
            {
                ln.Desc = att.Value;
            }

            // Runs before the DOI loop because each DOI copies ln.TypeObj as its ParentTypeObj.
            m_DataTypeTemplates.GetLNType(ln);

            foreach (XmlNode child in node.ChildNodes)
            {
                // Children other than DOI, such as text or comment nodes, are skipped here.
                if (child.LocalName == "DOI")
                {
                    var doi = new DOI();
                    doi.Parent = ln;
                    doi.ParentTypeObj = ln.TypeObj;

                    att = child.Attributes["name"];

                    if (att == null)
                    {
                        return null;
                    }

                    doi.Name = att.Value;

                    att = child.Attributes["desc"];

                    if (att != null)
                    {
                        doi.Desc = att.Value;
                    }

                    // ix is optional, but when present it must parse as an int: ix="3" sets Index
                    // 3, while ix="a" returns null for the whole LN.
                    att = child.Attributes["ix"];

                    if (att != null)
                    {
                        int ix = 0;

                        if (!int.TryParse(att.Value, out ix))
                        {
                            return null;
                        }

                        doi.Index = ix;
                    }

                    // Resolved before the DAI/SDI loop because those children take doi.TypeObj as
                    // their ParentTypeObj.
                    m_DataTypeTemplates.GetDOIType(doi);

                    foreach (XmlNode child2 in child.ChildNodes)
                    {
                        if (child2.LocalName == "DAI")
                        {
                            var dai = new DAI();
                            dai.Parent = doi;
                            dai.ParentTypeObj = doi.TypeObj;

                            if (!ReadDAI(dai, child2))
                            {
                                return null;
                            }

                            doi.Children.Add(dai);
                        }
                        else if (child2.LocalName == "SDI")
                        {
                            SDI sdi = new SDI();
                            sdi.Parent = doi;
                            sdi.ParentTypeObj = doi.TypeObj;

                            if (!ReadSDI(sdi, child2))
                            {
                                return null;
                            }

                            doi.Children.Add(sdi);
                        }
                    }

                    ln.DoIs.Add(doi);
                }
            }

            return ln;
        }

        /// <summary>
        /// Fills a DAI from its element. It returns false on a missing name, a non-integer ix or an
        /// unknown valKind, and the caller then discards the whole logical node.
        /// </summary>
        protected bool ReadDAI(DAI dai, XmlNode node)
        {
            XmlAttribute att = node.Attributes["name"];

            if (att == null)
            {
                return false;
            }

            dai.Name = att.Value;

            att = node.Attributes["sAddr"];

            if (att != null)
            {
                dai.sAddr = att.Value;
            }

            att = node.Attributes["ix"];

            if (att != null)
            {
                int ix = 0;

                if (!int.TryParse(att.Value, out ix))
                {
                    return false;
                }

                dai.Index = ix;
            }

            att = node.Attributes["valKind"];

            if (att != null)
            {
                try
                {
                    // Enum.Parse accepts a member name, case-sensitive, or a numeric string.
                    // Anything else throws ArgumentException, which is logged and turned into
                    // false.
                    dai.ValKind = (TypeMember.ValueKind)Enum.Parse(typeof(TypeMember.ValueKind), att.Value);
                }
                catch (ArgumentException ex)
                {
                    EPLogger.Current.Error(LogPrefix.Parser, String.Format("SCLFile.ReadDAI"), ex, dai, node);
                    return false;
                }
                
            }

            att = node.Attributes["desc"];

            if (att != null)
            {
                dai.Desc = att.Value;
            }

            // Only direct Val children are considered, not Val elements nested deeper.
            XmlNodeList valNodes = node.SelectNodes("./*[local-name()='Val']");

            foreach (XmlNode valNode in valNodes)
            {

                // Each Val overwrites the previous one, so with several Val elements only the last
                // one's text remains.
                dai.Value = valNode.InnerText;
            }

            // The type lookup comes last, after Parent, ParentTypeObj, Name and the value are set.
            m_DataTypeTemplates.GetDAIType(dai);

            return true;
        }

        /// <summary>
        /// Reads an SDI and recurses into nested SDI and DAI children to any depth. A failure
        /// anywhere below returns false up the chain, so one bad leaf fails the enclosing DOI and
        /// LN.
        /// </summary>
        protected bool ReadSDI(SDI sdi, XmlNode node)
        {
            XmlAttribute att = node.Attributes["name"];

            if (att == null)
            {
                return false;
            }

            sdi.Name = att.Value;

            att = node.Attributes["ix"];

            if (att != null)
            {
                int ix = 0;

                if (!int.TryParse(att.Value, out ix))
                {
                    return false;
                }

                sdi.Index = ix;
            }

            att = node.Attributes["desc"];

            if (att != null)
            {
                sdi.Desc = att.Value;
            }

            // Resolved before the child loop because nested items copy sdi.TypeObj as their
            // ParentTypeObj.
            m_DataTypeTemplates.GetSDIType(sdi);

            foreach (XmlNode child in node.ChildNodes)
            {
                if (child.LocalName == "DAI")
                {
                    var dai = new DAI();
                    dai.Parent = sdi;
                    dai.ParentTypeObj = sdi.TypeObj;

                    if (!ReadDAI(dai, child))
                    {
                        return false;
                    }

                    sdi.Children.Add(dai);
                }
                else if (child.LocalName == "SDI")
                {
                    var sdiChild = new SDI();
                    sdiChild.Parent = sdi;
                    sdiChild.ParentTypeObj = sdi.TypeObj;

                    if (!ReadSDI(sdiChild, child))
                    {
                        return false;
                    }

                    sdi.Children.Add(sdiChild);
                }
            }

            return true;
        }

        public Dataset ReadDataset(XmlDocument doc, string dsName)
        {
            // Selects by exact name across the whole document; zero or several DataSet elements
            // with that name give null.
            string WQ = string.Format("//*[local-name()='DataSet' and @name='{0:s}']", dsName);

            var nodes = doc.SelectNodes(WQ);

            if (nodes.Count != 1)
            {
                return null;  // Node must be found, only one
            }

            return ReadDataset(nodes[0]);
        }

        /// <summary>
        /// Builds a Dataset from a DataSet element. The name is required, and every child must be
        /// an FCDA that reads successfully, otherwise the whole dataset is null.
        /// </summary>
        public Dataset ReadDataset(XmlNode node)
        {
            var ds = new Dataset();

            XmlAttribute att = node.Attributes["name"];

            if (att == null)
            {
                return null;
            }

            ds.Name = att.Value;

            att = node.Attributes["desc"];

            if (att != null)
            {
                ds.Desc = att.Value;
            }

            foreach (XmlNode child in node.ChildNodes)
            {
                // A non-FCDA child node, including a comment or a whitespace text node kept by the
                // loader, rejects the whole dataset instead of being skipped.
                if (child.LocalName != "FCDA")
                {
                    return null;
                }

                var fcda = new FCDA();

                if (!fcda.ReadXML(child))
                {
                    return null;
                }

                ds.Entries.Add(fcda);
            }

            return ds;
        }

        /// <summary>
        /// Writes SCL
        /// </summary>
        /// <returns>Error code, zero if ok</returns>
        public int WriteXML(XmlDocument template, XmlWriter writer, SCLSettings settings)
        {
            // The root element opens in the SCL namespace and also gets a schemaLocation attribute
            // in the XML Schema instance namespace.
            writer.WriteStartElement("SCL", "http://www.iec.ch/61850/2003/SCL");
            writer.WriteAttributeString("xsi", "schemaLocation", "http://www.w3.org/2001/XMLSchema-instance", "http://www.iec.ch/61850/2003/SCL SCL.xsd");

            // Ed1 has no attributes
            if (Edition != SCLSettings.Edition1)
            {
                // Edition values starting with Edition2, Amd1 included, get version and revision.
                // Any other value besides Edition1 is rejected before anything but the root start
                // tag is written.
                if (Edition.StartsWith(SCLSettings.Edition2))
                {
                    writer.WriteAttributeString("version", "2007");
                    writer.WriteAttributeString("revision", ((Char)((Int32)'A' + Revision - 1)).ToString());  // 1 => A, 2 => B, 3 => C, 4 => D

                    // 2.0 Amd1
                    if (Edition == SCLSettings.Edition2Amd1)
                    {
                        writer.WriteAttributeString("release", "4");
                    }
                }
                else
                {
                    EPLogger.Current.Warn(LogPrefix.Parser, string.Format("SCLFile.WriteXML  Unsupported SCL edition"), null, template, writer, settings);
                    return (int)ErrorCode.UnsupportedData;
                }
            }


            // The IsP3 path builds content from the model: the header from the template,
            // communication from SubNetworks, one IED per non-null entry, then the templates.
            if (IsP3)
            {
                WriteHeader(template, writer);
                P3WriteCommunication(writer, settings);
                foreach (var ied in IEDs)
                {
                    if (ied == null)
                    {
                        continue;  // Should not happen
                    }

                    // The first IED that fails stops the write and its code is returned.
                    int err = P3WriteIED(template, writer, ied, settings);

                    if (err != 0)
                    {
                        return err;
                    }

                }
                // Only types flagged InUse are written, grouped in LNType, DOType, DAType,
                // EnumType order.
                writer.WriteStartElement("DataTypeTemplates");
                foreach (var dt in m_DataTypeTemplates.LNTypes.Values)
                {
                    if (dt.InUse)
                    {
                        dt.WriteXML(writer, settings);
                    }
                }
                foreach (var dt in m_DataTypeTemplates.DOTypes.Values)
                {
                    if (dt.InUse)
                    {
                        dt.WriteXML(writer, settings);
                    }
                }
                foreach (var dt in m_DataTypeTemplates.DATypes.Values)
                {
                    if (dt.InUse)
                    {
                        dt.WriteXML(writer, settings);
                    }
                }
                foreach (var dt in m_DataTypeTemplates.EnumTypes.Values)
                {
                    if (dt.InUse)
                    {
                        dt.WriteXML(writer, settings);
                    }
                }
                writer.WriteEndElement();  // DataTypeTemplates
            }
            else
            {
                // This path writes only IEDs[0]. All four steps run even if an earlier one fails,
                // and any nonzero code then becomes InvalidData.
                var errHeader = WriteHeader(template, writer);
                var errCom = P5WriteCommunication(template, writer);
                var errIED = P5WriteIED(template, writer, IEDs[0]);
                var errTT = P5WriteDataTypeTemplates(template, writer);

                if (errHeader != 0 || errCom != 0 || errIED != 0 || errTT != 0)
                {
                    return (int)ErrorCode.InvalidData;
                }

            }


            writer.WriteEndElement();  // SCL

            return 0;
        }

        /// <summary>
        /// Writes boolean value using "true" or "false" strings to writer object
        /// </summary>
        /// <param name="writer">Writer object to write value to</param>
        /// <param name="value">Value to write</param>
        /// <param name="name">Attribute name to be written</param>
        protected void WriteBoolAttribute(XmlWriter writer, bool value, string name)
        {
            writer.WriteAttributeString(name, value ? "true" : "false");
        }

        /// <summary>
        /// Writes the header part of the output from the template. Clones are written, so the
        /// template itself is never altered.
        /// </summary>
        protected int WriteHeader(XmlDocument template, XmlWriter writer)
        {
            try
            {
                var nodes = template.GetElementsByTagName("SCL")[0].ChildNodes;
                foreach (XmlNode node in nodes)
                {
                    // Only Private elements that are direct children of SCL are copied, and they
                    // appear before Header in the output.
                    if (node.Name == "Private") node.Clone().WriteTo(writer);
                }

                nodes = template.GetElementsByTagName("Header");

                // With zero or several Header elements only a warning is logged and OK is still
                // returned. An exception, such as from a template without any SCL element, returns
                // InvalidData.
                if (nodes.Count == 1)
                {
                    XmlElement element = (XmlElement)nodes[0].Clone();
                    element.SetAttribute("id", "Zallanex Electric SCL");
                    var version = Assembly.GetEntryAssembly().GetName().Version;
                    element.SetAttribute("toolID", $"P3/P5 setting tool v{version.Major}.{version.Minor}.{version.Build}");
                    element.WriteTo(writer);
                }
                else
                {
                    EPLogger.Current.Warn(LogPrefix.Parser, string.Format("SCLFile.WriteHeader  Not one Header tag"), null, template, writer);
                }


                return (int)ErrorCode.OK;
            }
            catch (Exception e)
            {
                EPLogger.Current.Error(LogPrefix.Parser, "SCLFile.WriteHeader", e, template, writer);
                return (int)ErrorCode.InvalidData;
            }
        }

        /// <summary>
        /// Writes a clone of the template's single Communication element. Its single ConnectedAP is
        /// first given iedName TEMPLATE, then its descendant element names are capitalised and its
        /// P values normalised. A count other than one only logs a warning and still returns OK;
        /// for Communication nothing is written in that case.
        /// </summary>
        protected int P5WriteCommunication(XmlDocument template, XmlWriter writer)
        {
            try
            {
                var nodes = template.GetElementsByTagName("Communication");

                if (nodes.Count == 1)
                {
                    var communication = nodes[0].Clone();

                    nodes = communication.SelectNodes(".//*[local-name()='ConnectedAP']");

                    if (nodes.Count == 1)
                    {
                        var connectedAP = (XmlElement)nodes[0];

                        connectedAP.SetAttribute("iedName", "TEMPLATE");
                        // Old and new parent are the same node, so each child is moved to the end
                        // in turn and order is kept. This must run before SetPItemsValues, whose
                        // queries match the capitalised local name P.
                        MakeChildsFirstLetterUpperCase(connectedAP, connectedAP);
                        SetPItemsValues(connectedAP);
                    }
                    else
                    {
                        EPLogger.Current.Warn(LogPrefix.Parser, string.Format("SCLFile.P5WriteCommunication  Not one ConnectedAP tag"), null, template, writer);
                    }

                    // The clone is written even when no single ConnectedAP was found, in which
                    // case its content is unchanged.
                    communication.WriteTo(writer);
                }
                else
                {
                    EPLogger.Current.Warn(LogPrefix.Parser, string.Format("SCLFile.P5WriteCommunication  Not one Communication tag"), null, template, writer);
                }

                return (int)ErrorCode.OK;
            }
            catch (Exception e)
            {
                EPLogger.Current.Error(LogPrefix.Parser, "SCLFile.P5WriteCommunication", e, template, writer);
                return (int)ErrorCode.InvalidData;
            }
        }

        /// <summary>
        /// Changes childnodes first chars to upper case.
        /// </summary>
        /// <param name="oldNode">Parent from where childnodes are taken</param>
        /// <param name="newNode">New parent where childnodes are appended after processing them</param>
        protected void MakeChildsFirstLetterUpperCase(XmlNode oldNode, XmlNode newNode)
        {
            // The count is fixed up front and index 0 is always taken, because each pass removes
            // the first child from oldNode. When oldNode and newNode are the same node, the moved
            // child goes to the back, and after length passes each original child has been handled
            // once, in its original order.
            var length = oldNode.ChildNodes.Count;
            for (var i = 0; i < length; i++)
            {
                XmlNode node = oldNode.ChildNodes[0];
                if (node.GetType() == typeof(XmlElement))
                {
                    // The replacement element keeps prefix and namespace, with only the first
                    // letter of the local name upper-cased: address becomes Address, and an
                    // already capitalised name is unchanged.
                    var newElement = newNode.OwnerDocument.CreateElement(node.Prefix,
                        node.LocalName.Substring(0, 1).ToUpper() + node.LocalName.Substring(1), node.NamespaceURI);
                    // Appending an attribute owned by another element moves it, so node's
                    // collection shrinks and the loop ends once every attribute sits on
                    // newElement.
                    while (node.Attributes.Count > 0)
                        newElement.Attributes.Append(node.Attributes[0]);
                    oldNode.RemoveChild(node);
                    newNode.AppendChild(newElement);
                    // Recursion runs after node is detached. node is now the old parent whose
                    // children are drained into newElement, so the whole subtree is renamed.
                    MakeChildsFirstLetterUpperCase(node, newElement);
                }
                else
                {
                    // Text, comment and other non-element nodes are moved unchanged.
                    oldNode.RemoveChild(node);
                    newNode.AppendChild(node);
                }
            }
        }


        /// <summary>
        /// Normalises P values under parent by their type attribute. VLAN-ID is left-padded with
        /// zeros to three characters (5 becomes 005), MAC-Address is upper-cased, and APPID is
        /// padded to four characters (1A becomes 001A). Values already long enough are left as they
        /// are.
        /// </summary>
        protected void SetPItemsValues(XmlElement parent)
        {
            foreach (XmlElement node in parent.SelectNodes(".//*[local-name()='P'][@type='VLAN-ID']"))
            {
                node.InnerText = node.InnerText.PadLeft(3, '0');
            }

            foreach (XmlElement node in parent.SelectNodes(".//*[local-name()='P'][@type='MAC-Address']"))
            {
                node.InnerText = node.InnerText.ToUpper();
            }

            foreach (XmlElement node in parent.SelectNodes(".//*[local-name()='P'][@type='APPID']"))
            {
                node.InnerText = node.InnerText.PadLeft(4, '0');
            }
        }

        /// <summary>
        /// Writes the template's IED element in streamed pieces: its start tag, a patched Services
        /// section, the AccessPoint and Server start tags, the generated GOOSE reception block,
        /// Authentication, and the patched LDevice. The template element is cloned first, so edits
        /// never reach the caller's document. Any exception is logged and returns InvalidData.
        /// </summary>
        protected int P5WriteIED(XmlDocument template, XmlWriter writer, IED ied)
        {
            try
            {
                var nodes = template.GetElementsByTagName("IED");

                foreach (var node in nodes)
                {
                    XmlElement iedElement = (XmlElement)((XmlNode)node).Clone();

                    // Name and type are overwritten; other IED attributes come from the template
                    // unchanged.
                    iedElement.SetAttribute("name", "TEMPLATE");
                    iedElement.SetAttribute("type", "Tortenor P5");

                    iedElement.WriteStartElementAndAttributes(writer);

                    var servicesElement = (XmlElement)iedElement.SelectSingleNode(".//*[local-name()='Services']");

                    var gseElement = (XmlElement)servicesElement.SelectSingleNode(".//*[local-name()='GSEDir']");
                    var clientServices = (XmlElement)servicesElement.SelectSingleNode(".//*[local-name()='ClientServices']");
                    var dynAssociation = (XmlElement)servicesElement.SelectSingleNode(".//*[local-name()='DynAssociation']");

                    // Edition1 output drops DynAssociation's max and the GSEDir and ClientServices
                    // elements. Other editions instead set nameLength 64, DynAssociation max 8,
                    // and resvTms and owner true on ReportSettings.
                    if (Edition == SCLSettings.Edition1)
                    {
                        dynAssociation.RemoveAttribute("max");

                        if (gseElement != null)
                            servicesElement.RemoveChild(gseElement);
                        if (clientServices != null)
                            servicesElement.RemoveChild(clientServices);
                    }

                    var reportSettings = (XmlElement)servicesElement.SelectSingleNode(".//*[local-name()='ReportSettings']");
                    if (Edition != SCLSettings.Edition1)
                    {
                        servicesElement.SetAttribute("nameLength", "64");
                        dynAssociation.SetAttribute("max", "8");
                        reportSettings.SetAttribute("resvTms", "true");
                        reportSettings.SetAttribute("owner", "true");
                    }
                    servicesElement.WriteTo(writer);

                    XmlNode accessPointElement = iedElement.SelectSingleNode(".//*[local-name()='AccessPoint']");
                    accessPointElement.WriteStartElementAndAttributes(writer);
                    var serverElement = accessPointElement.SelectSingleNode(".//*[local-name()='Server']");
                    serverElement.WriteStartElementAndAttributes(writer);

                    // The GOOSE block goes inside Server before Authentication and LDevice, the
                    // same position the P3 path uses.
                    InsertGooseReceptionDefinitions(writer);

                    var authenticationElement = serverElement.SelectSingleNode(".//*[local-name()='Authentication']");
                    authenticationElement.WriteTo(writer);
                    var lDeviceElement = serverElement.SelectSingleNode(".//*[local-name()='LDevice']");

                    // Edition 1 writes Inputs element with empty attributes if IED has one ExtRef
                    var ln0Element = iedElement.SelectSingleNode(".//*[local-name()='LN0']");
                    // Inputs is searched only inside LN0 and is removed for Edition1; other
                    // editions keep the template's Inputs.
                    var inputElements = ln0Element.SelectSingleNode(".//*[local-name()='Inputs']");
                    if (Edition == SCLSettings.Edition1)
                    {
                        if (inputElements != null) ln0Element.RemoveChild(inputElements);
                    }

                    // Datasets are stripped from the template LN0, and each ReportControl gets its
                    // rptID from the IED's BRCB or URCB of the same name.
                    UpdateDataSet(ln0Element);
                    UpdateReportControl(ln0Element, ied);

                    foreach (XmlElement childNode in ln0Element.SelectNodes(".//*[local-name()='ExtRef']"))
                    {
                        childNode.SetAttribute("serviceType", "GOOSE");
                    }

                    foreach (XmlElement childNode in ln0Element.SelectNodes(".//*[local-name()='GSEControl']"))
                    {
                        // appID is derived from the control block's name: name gcb1 gives
                        // TEMPLATERelay/LLN0.gcb1.
                        childNode.SetAttribute("appID", $"TEMPLATERelay/LLN0.{childNode.GetAttribute("name")}");
                    }

                    foreach (XmlElement childNode in ln0Element.SelectNodes(".//*[local-name()='DAI'][@name='swRev']"))
                    {
                        // Every swRev DAI inside LN0 receives the IED's Version as its Val text.
                        childNode.SelectSingleNode(".//*[local-name()='Val']").InnerText = ied.Version;
                    }

                    // The whole LDevice is written from the edited clone, so the LN0 changes above
                    // are what appears in the output.
                    lDeviceElement.WriteTo(writer);
                }

                // These three calls close Server, AccessPoint and IED, balancing the three
                // WriteStartElementAndAttributes calls made in the loop.
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.WriteEndElement();

                return (int)ErrorCode.OK;
            }
            catch (Exception e)
            {
                EPLogger.Current.Error(LogPrefix.Parser, $"{nameof(SCLFile)}.{nameof(P5WriteIED)}  {ErrorCode.InvalidData}", e, template, writer, ied);
                return (int)ErrorCode.InvalidData;
            }
        }

        protected int P5WriteDataTypeTemplates(XmlDocument template, XmlWriter writer)
        {
            try
            {
                // Copies every DataTypeTemplates element of the template verbatim through clones.
                // nameof supplies the tag name, so renaming the DataTypeTemplates type would
                // change the element searched for.
                var nodes = template.GetElementsByTagName(nameof(DataTypeTemplates));

                foreach (var node in nodes)
                {
                    ((XmlNode)node).Clone().WriteTo(writer);
                }

                return (int)ErrorCode.OK;
            }
            catch (Exception e)
            {
                EPLogger.Current.Error(LogPrefix.Parser, $"{nameof(SCLFile)}.{nameof(P5WriteDataTypeTemplates)}  {ErrorCode.InvalidData}", e, template, writer);
                return (int)ErrorCode.InvalidData;
            }
        }

        /// <summary>
        /// Writes a Private block holding a GooseReceive element in its own namespace, with NIx and
        /// ANIx limits and commented sample entries. IsP3 selects the Private type, adds appID and
        /// MAC-Address attributes and picks the limits: 64 NI and 5 ANI for P3, 128 NI and 8 ANI
        /// otherwise.
        /// </summary>
        protected void InsertGooseReceptionDefinitions(XmlWriter writer)
        {
            writer.WriteComment("GOOSE RECEPTION DEFINITIONS ==========================================");
            writer.WriteStartElement("Private");
            writer.WriteAttributeString("type", IsP3 ? "JaldeMex-IEDP3x-GOOSE" : "JaldeMex-IEDP5x-GOOSE");
            writer.WriteStartElement("GooseReceive", "http://www.zallanex-electric.com/IEC61850/XMLSchema");
            if (IsP3)
            {
                writer.WriteAttributeString("appID", "5");
                writer.WriteAttributeString("MAC-Address", "5");
            }
            writer.WriteStartElement("NIx");
            writer.WriteAttributeString("max", IsP3 ? "64" : "128");
            // The sample entries are XML comments, so the output shows the expected NI layout
            // without it being parsed as content; the non-P3 variant adds AttIndex and BitIndex.
            writer.WriteComment(@"<NI id=""ExtRef ordering value"" initialValue=""Last/On/Off"" ref=""IntAdd reference value: NIx""" + (IsP3 ? @"/>" : @" AttIndex=""int"" BitIndex=""int""/>"));
            writer.WriteComment(@"<NI id=""x"" initialValue=""Last"" ref=""NIx""" + (IsP3 ? @"/>" : @" AttIndex=""0"" BitIndex=""0""/>"));
            writer.WriteEndElement();
            writer.WriteStartElement("ANIx");
            writer.WriteAttributeString("max", IsP3 ? "5" : "8");
            if (!IsP3)
            {
                writer.WriteComment(@"<ANI id=""ExtRef ordering value"" ref=""IntAdd reference value: ANIx"" AttIndex=""int""/>");
                writer.WriteComment(@"<ANI id=""1x"" ref=""ANIx"" AttIndex=""0""/>");
            }
            // Closes ANIx; the next two calls close GooseReceive and then Private.
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
        }

        protected void UpdateDataSet(XmlNode parent)
        {
            // Every DataSet under parent is removed. The matches are copied into a list first, so
            // the removals do not disturb the node enumeration.
            var nodes = parent.SelectNodes(".//*[local-name()='DataSet']").Cast<XmlNode>().ToList();

            foreach (var node in nodes)
            {
                XmlNode dsNode = (XmlNode)node;

                parent.RemoveChild(dsNode);
            }
        }

        /// <summary>
        /// Sets rptID on each ReportControl under parent. The first letter of its name picks the
        /// list: b searches BrcBs and u searches UrcBs, each by exact name, so brcb01 is looked up
        /// in BrcBs. Any other letter, or a name with no match, leaves rptId null and logs a
        /// warning.
        /// </summary>
        protected void UpdateReportControl(XmlNode parent, IED ied)
        {
            var nodes = parent.SelectNodes(".//*[local-name()='ReportControl']");

            foreach (var node in nodes)
            {
                XmlElement rcNode = (XmlElement)node;

                string rcName = rcNode.GetAttribute("name");
                string rptId = null;

                if (rcName[0] == 'b')
                {
                    rptId = ied.BrcBs.FirstOrDefault(x => x.Name == rcName)?.ReportID;
                }
                else if (rcName[0] == 'u')
                {
                    rptId = ied.UrcBs.FirstOrDefault(x => x.Name == rcName)?.ReportID;
                }

                if (rptId == null)
                {
                    //Not found, write empty content
                    EPLogger.Current.Warn(LogPrefix.Parser, $"{nameof(SCLFile)}.{nameof(UpdateReportControl)}  ReportControl rptID not found, name = {rcName}", null, parent, ied);
                }

                rcNode.SetAttribute("rptID", rptId);

                // An empty datSet attribute is removed rather than written as an empty value.
                if (rcNode.GetAttribute("datSet") == string.Empty)
                {
                    rcNode.RemoveAttribute("datSet");
                }
            }
        }

        /// <summary>
        /// Wraps the XML of each non-null subnetwork in one Communication element.
        /// </summary>
        protected void P3WriteCommunication(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("Communication");

            foreach (var sn in SubNetworks)
            {
                sn?.WriteXML(writer, settings);
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Builds one IED element from the model. It writes attributes and a Private type marker,
        /// then the template's Services adjusted for edition and settings, then AccessPoint and
        /// Server with the GOOSE block, a fixed Authentication and one LDevice per logical device.
        /// Services is a clone, so the template is not modified, and every step on it copes with a
        /// template that has no Services.
        /// </summary>
        protected int P3WriteIED(XmlDocument template, XmlWriter writer, G5.iec61850.IED ied, SCLSettings settings)
        {
            writer.WriteStartElement("IED");
            writer.WriteAttributeString("name", ied.Name);
            writer.WriteAttributeString("type", ied.IedType);
            writer.WriteAttributeString("manufacturer", ied.Manufacturer);
            writer.WriteAttributeString("configVersion", ied.ConfigVersion);

            writer.WriteStartElement("Private");
            writer.WriteAttributeString("type", "JaldeMex-IED-Type");
            // An IedType starting with P3U gets the first marker value; every other type gets the
            // second.
            writer.WriteValue(ied.IedType.StartsWith("P3U") ? "P3x" : "P3x3x");
            writer.WriteEndElement();

            // The first Services element anywhere in the template is used.
            var services = template.SelectSingleNode(".//*[local-name()='Services']")?.Clone() as XmlElement;
            if (Edition != SCLSettings.Edition1)
            {
                services?.SetAttribute("nameLength", "64");

                var reportSettings = services?.SelectSingleNode(".//*[local-name()='ReportSettings']") as XmlElement;
                if (RsrvTms && reportSettings != null)
                {
                    reportSettings.SetAttribute("resvTms", "true");
                }
                if (Owner && reportSettings != null)
                {
                    reportSettings.SetAttribute("owner", "true");
                }
            }

            // Cleanup GOOSE services if not used (P3 has no GooseSecurity and MACAddress PPP settings to create)
            if (Edition == SCLSettings.Edition1 || !settings.NroDynAssociation)
            {
                var dynAssociation = services?.SelectSingleNode(".//*[local-name()='DynAssociation']") as XmlElement;
                dynAssociation?.RemoveAttribute("max");
            }

            // For Edition1, a GSESettings element with fixed cbName, datSet and appID values is
            // appended and GSEDir is removed.
            if (Edition == SCLSettings.Edition1)
            {
                // A.33.5.2 Service with goose publisher services
                var gooseSettings = services?.OwnerDocument?.CreateElement(services.Prefix, "GSESettings", services.NamespaceURI);
                // The null-conditional chain stops before CreateElement when services is null, so
                // services.Prefix is never read in that case.
                if (gooseSettings != null)
                {
                    gooseSettings.SetAttribute("cbName", "Fix");
                    gooseSettings.SetAttribute("datSet", "Fix");
                    gooseSettings.SetAttribute("appID", "Conf");
                    services?.AppendChild(gooseSettings);
                }

                // A.5.4 GOOSE subscription server and 7-2:4.5.4.4 SimulationSupport + A.33.5.3 Service with goose subscriber services
                var gseDir = services?.SelectSingleNode(".//*[local-name()='GSEDir']");
                if (gseDir != null)
                {
                    services.RemoveChild(gseDir);
                }
            }

            // Cleanup ClientServices element for P3, as they are not supported with P3 only IED
            var clientServices = services?.SelectSingleNode(".//*[local-name()='ClientServices']");
            // ClientServices is dropped for Edition1 or when the ClientServices setting is off.
            if (Edition == SCLSettings.Edition1 || !settings.ClientServices)
            {
                if (clientServices != null)
                {
                    services.RemoveChild(clientServices);
                }
            }
            services?.WriteTo(writer);

            writer.WriteStartElement("AccessPoint");
            writer.WriteAttributeString("name", ied.AP.Name);
            writer.WriteStartElement("Server");

            InsertGooseReceptionDefinitions(writer);

            writer.WriteStartElement("Authentication");
            writer.WriteAttributeString("none", "true");
            writer.WriteEndElement(); // Authentication

            // WriteLN0 receives the IED, not the logical device, so each LDevice gets the same LN0
            // content, followed by that device's own non-null LNs.
            foreach (var ld in ied.LDs)
            {
                writer.WriteStartElement("LDevice");
                writer.WriteAttributeString("inst", ld.Name);
                int err = WriteLN0(template, writer, ied, settings);
                if (err != 0)
                {
                    return err;
                }
                foreach (var ln in ld.LNs)
                {
                    ln?.WriteXML(writer, settings);
                }
                writer.WriteEndElement();
            }

            writer.WriteEndElement(); // Server
            writer.WriteEndElement(); // AccessPoint
            writer.WriteEndElement(); // IED

            return (int)ErrorCode.OK;
        }

        /// <summary>
        /// Writes LN0 from the IED's model in this order: a dataset Private marker, datasets, BRCB
        /// then URCB report controls, DOIs copied from the template's first LN0, Inputs chosen by
        /// ICD mode and edition, and one GSEControl per GOOSE control block.
        /// </summary>
        protected int WriteLN0(XmlDocument template, XmlWriter writer, G5.iec61850.IED ied, SCLSettings settings)
        {
            writer.WriteStartElement("LN0");
            writer.WriteAttributeString("lnClass", "LLN0");
            writer.WriteAttributeString("inst", "");
            writer.WriteAttributeString("lnType", "LLN0_0");

            // LN0 private part for datasets
            writer.WriteStartElement("Private");
            writer.WriteAttributeString("type", "JaldeMex-IEDP3x-DataSet");
            writer.WriteValue("DS[1-3]{1}|DSG[1-2]{1}");  // Static
            writer.WriteEndElement();

            foreach (var ds in ied.Datasets)
            {
                ds.WriteXML(writer, settings);
            }

            // BrcBs and UrcBs are skipped when null, and the codes WriteRCB returns are discarded
            // here.
            ied.BrcBs?.ForEach(rcb => WriteRCB(writer, ied, rcb, settings));
            ied.UrcBs?.ForEach(rcb => WriteRCB(writer, ied, rcb, settings));

            // Each DOI from the template's first LN0 is cloned, so replacing its swRev Val with
            // ProgramVersion leaves the template unchanged.
            var lcNode = template.SelectSingleNode(".//*[local-name()='LN0']");
            var dois = lcNode.SelectNodes(".//*[local-name()='DOI']");
            foreach (var doNode in dois)
            {
                var node = ((XmlElement)doNode).Clone();
                var doi = (XmlElement)node;
                foreach (XmlElement dai in doi.ChildNodes)
                {
                    // Only direct children named swRev that have a Val descendant are changed; all
                    // other DOI content is copied as is.
                    if (dai.GetAttribute("name") != "swRev") continue;

                    var swRevNode = dai.SelectSingleNode(".//*[local-name()='Val']");
                    if (swRevNode == null) continue;

                    swRevNode.InnerText = ProgramVersion;
                }
                node.WriteTo(writer);
            }

            // There are four cases. Non-ICD Edition2 or later writes one ExtRef per slot. Non-ICD
            // Edition1 writes Inputs only when some slot is usable, and then only those slots. ICD
            // Edition2 or later writes 69 defaults, and ICD Edition1 writes no Inputs.
            if (!settings.IsICD)
            {
                if (Edition != SCLSettings.Edition1)  // A.33.3.6
                {
                    writer.WriteStartElement("Inputs");

                    for (int i = 0; i < ied.ExtRefs.Length; i++)
                    {
                        ExtRef inExtRef = ied.ExtRefs[i];

                        if (inExtRef.InUse && inExtRef.IsStatusOk)
                        {
                            inExtRef.WriteXML(writer, settings);
                        }
                        else
                        {
                            // A slot that is unused or not OK gets a default entry for its 1-based
                            // position: index 0 becomes NI1 and index 64 becomes ANI1.
                            WriteDefaultExtRef(writer, i + 1);
                        }
                    }

                    writer.WriteEndElement();
                }
                else if (ied.ExtRefs.Any(e => e.InUse && e.IsStatusOk))
                {
                    writer.WriteStartElement("Inputs");

                    foreach (var inExtRef in ied.ExtRefs)
                    {
                        if (inExtRef.InUse && inExtRef.IsStatusOk)
                        {
                            inExtRef.WriteXML(writer, settings);
                        }
                    }

                    writer.WriteEndElement();
                }
            }
            else if (settings.IsICD && Edition != SCLSettings.Edition1)
            {
                writer.WriteStartElement("Inputs");

                // i runs from 1 to 69, giving NI1 to NI64 and ANI1 to ANI5, the same counts as the
                // P3 NIx and ANIx maximums.
                for (int i = 1; i < 70; i++)
                {
                    WriteDefaultExtRef(writer, i);
                }

                writer.WriteEndElement();
            }

            foreach (var goCB in ied.GoCBs)
            {
                writer.WriteStartElement("GSEControl");
                writer.WriteAttributeString("name", goCB.Name);
                writer.WriteAttributeString("type", "GOOSE");
                writer.WriteAttributeString("appID", goCB.GooseID);
                writer.WriteAttributeString("confRev", goCB.ConfRev.ToString());
                if (goCB.Dataset != null) writer.WriteAttributeString("datSet", goCB.Dataset.Name);
                // fixedOffs appears only for editions after Edition1 and only when FixedLength is
                // true, so it is never written as false.
                if (Edition != SCLSettings.Edition1 && goCB.FixedLength) WriteBoolAttribute(writer, goCB.FixedLength, "fixedOffs");
                writer.WriteEndElement();
            }

            writer.WriteEndElement();

            return 0;
        }

        /// <summary>
        /// index is 1-based: up to 64 it maps to NI plus the index, above that to ANI plus index
        /// minus 64, so 64 gives NI64 and 65 gives ANI1.
        /// </summary>
        private void WriteDefaultExtRef(XmlWriter writer, int index)
        {
            writer.WriteStartElement("ExtRef");
            writer.WriteAttributeString("serviceType", "GOOSE");
            writer.WriteAttributeString("intAddr", index > 64 ? $"ANI{index - 64}" : $"NI{index}");
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes report control block elements
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="rcb"></param>
        /// <returns>Error code, zero if ok</returns>
        protected int WriteRCB(XmlWriter writer, G5.iec61850.IED ied, RCB rcb, SCLSettings settings)
        {
            // Writes one ReportControl with TrgOps, OptFields and RptEnabled children. Edition1
            // output omits indexed, gi and bufOvfl.
            writer.WriteStartElement("ReportControl");
            writer.WriteAttributeString("name", rcb.Name);
            writer.WriteAttributeString("rptID", rcb.ReportID);
            writer.WriteAttributeString("intgPd", rcb.IntegPeriod.ToString());
            writer.WriteAttributeString("confRev", rcb.ConfRev.ToString());
            // Dataset may be left undefined, allowed by 61850 sclModel also for RCBs
            if (rcb.DatasetName != null)
                writer.WriteAttributeString("datSet", rcb.DatasetName);
            // buffered comes from the runtime type and is true only for BRCB instances.
            writer.WriteAttributeString("buffered", rcb is BRCB ? "true" : "false");
            writer.WriteAttributeString("bufTime", rcb.BufferTime.ToString());

            // Listed RCBs
            if ((Edition != SCLSettings.Edition1) && settings.ListIndexedRCBs)
            {
                // With ListIndexedRCBs on and an edition after Edition1, blocks are marked as not
                // indexed. The same setting suppresses the max on RptEnabled below.
                writer.WriteAttributeString("indexed", "false");
            }

            writer.WriteStartElement("TrgOps");
            WriteBoolAttribute(writer, rcb.TriggerDataChange, "dchg");
            WriteBoolAttribute(writer, rcb.TriggerQualityChange, "qchg");
            WriteBoolAttribute(writer, rcb.TriggerDataUpdate, "dupd");
            WriteBoolAttribute(writer, rcb.TriggerIntegrity, "period");
            if (Edition != SCLSettings.Edition1)
                WriteBoolAttribute(writer, rcb.TriggerGI, "gi");
            writer.WriteEndElement();

            writer.WriteStartElement("OptFields");
            WriteBoolAttribute(writer, rcb.FieldSeqNro, "seqNum");
            WriteBoolAttribute(writer, rcb.FieldTimestamp, "timeStamp");
            WriteBoolAttribute(writer, rcb.FieldReason, "reasonCode");
            WriteBoolAttribute(writer, rcb.FieldDataset, "dataSet");
            WriteBoolAttribute(writer, rcb.FieldDataRef, "dataRef");
            WriteBoolAttribute(writer, rcb.FieldConfRev, "configRef");
            WriteBoolAttribute(writer, rcb.FieldEntryID, "entryID");
            if (Edition != SCLSettings.Edition1)
                writer.WriteAttributeString("bufOvfl", rcb.FieldOverflow ? "true" : "false");
            writer.WriteEndElement();

            writer.WriteStartElement("RptEnabled");
            // max 8 is written only when the IED has InstantiatedRcBs and ListIndexedRCBs is off;
            // otherwise RptEnabled is empty.
            if (ied.InstantiatedRcBs && !settings.ListIndexedRCBs)
                writer.WriteAttributeString("max", "8");
            writer.WriteEndElement();

            writer.WriteEndElement();

            return (int)ErrorCode.OK;
        }
    }
}
