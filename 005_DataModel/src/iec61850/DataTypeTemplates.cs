/*
 * Loads the type definitions of an SCL document's DataTypeTemplates section into four id-keyed
 * dictionaries, links them to each other, and writes each type back out as XML. Read first parses
 * every LNodeType, DOType, DAType and EnumType child into its dictionary, with member types kept
 * as strings. It then makes a second pass that replaces each string with the matching type object.
 * Both passes stop at the first problem and return false, leaving whatever was already added in
 * place. The Get methods then resolve instance nodes against this linked tree: an LN finds its
 * LNodeType by its LnType, and DOI, DAI and SDI nodes find their member types through a
 * ParentTypeObj that must be set beforehand.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace DataModel.iec61850
{
    public class DataTypeTemplates
    {
        /// <summary>
        /// Keyed by the id attribute of each LNodeType; filled by ReadLNType and searched by
        /// GetLNType and GetLNTypeByName.
        /// </summary>
        public Dictionary<string,LNodeType> LNTypes { get; set; } = new Dictionary<string, LNodeType>();
        /// <summary>
        /// DOType definitions keyed by id; LN members, SDO members and the CDC and ctlModel queries
        /// all resolve against this dictionary.
        /// </summary>
        public Dictionary<string, DOType> DOTypes { get; set; } = new Dictionary<string, DOType>();
        /// <summary>
        /// DAType definitions keyed by id, the link targets of DA and BDA members whose bType is
        /// Struct.
        /// </summary>
        public Dictionary<string, DAType> DATypes { get; set; } = new Dictionary<string, DAType>();
        /// <summary>
        /// EnumType definitions keyed by id, the link targets of DA and BDA members whose bType is
        /// Enum.
        /// </summary>
        public Dictionary<string, EnumType> EnumTypes { get; set; } = new Dictionary<string, EnumType>();

        /// <summary>
        /// Looks up the LNodeType named by ln.LnType and stores it in ln.TypeObj, returning true. A
        /// null LnType or an unknown id returns false and leaves TypeObj unchanged.
        /// </summary>
        public bool GetLNType(LN ln)
        {
            // Checked first because TryGetValue throws ArgumentNullException on a null key.
            if (ln.LnType == null)
            {
                return false;
            }
            LNodeType type = null;

            if (!LNTypes.TryGetValue(ln.LnType, out type))
            {
                return false;
            }
            ln.TypeObj = type;
            return true;
        }

        /// <summary>
        /// Resolves a DOI's type through the LNodeType already stored in its ParentTypeObj, so that
        /// property must be set before the call. The DOI name is looked up among that type's
        /// members, which Read links to DOType objects.
        /// </summary>
        public bool GetDOIType(DOI doi)
        {
            LNodeType type = doi.ParentTypeObj;
            if (type == null)
            {
                return false;
            }

            TypeMember typeMember = null;
            if (!type.Members.TryGetValue(doi.Name, out typeMember))
            {
                return false;
            }
            // The as-cast yields null rather than throwing if TypeObj is not a DOType; true is
            // still returned in that case.
            doi.TypeObj = typeMember.TypeObj as DOType;
            return true;
        }

        /// <summary>
        /// Resolves a DAI's member type through its parent DOType. There is no cast here, because a
        /// DOType member may link to a DAType, an EnumType or a DOType (for an SDO), or stay
        /// unlinked when its bType is neither Struct nor Enum.
        /// </summary>
        public bool GetDAIType(DAI dai)
        {
            DOType type = dai.ParentTypeObj;
            if (type == null)
            {
                return false;
            }

            TypeMember typeMember = null;
            if (!type.Members.TryGetValue(dai.Name, out typeMember))
            {
                return false;
            }
            dai.TypeObj = typeMember.TypeObj;
            return true;
        }

        /// <summary>
        /// Same lookup as GetDAIType, for an SDI whose parent is a DOType. The result is cast to
        /// DOType, so a name that matches a DA member gives a null TypeObj while true is still
        /// returned.
        /// </summary>
        public bool GetSDIType(SDI sdi)
        {
            DOType type = sdi.ParentTypeObj;
            if (type == null)
            {
                return false;
            }

            TypeMember typeMember = null;
            if (!type.Members.TryGetValue(sdi.Name, out typeMember))
            {
                return false;
            }
            sdi.TypeObj = typeMember.TypeObj as DOType;
            return true;
        }

        /// <summary>
        /// Returns the LNodeType with the given id, or null when none exists; a null name makes
        /// TryGetValue throw ArgumentNullException.
        /// </summary>
        public LNodeType GetLNTypeByName(string name)
        {
            LNodeType type = null;
            if (!LNTypes.TryGetValue(name, out type))
            {
                return null;
            }

            return type;
        }

        /// <summary>
        /// Returns the DOType with the given id, or null when none exists; a null name throws from
        /// TryGetValue here as well.
        /// </summary>
        public DOType GetDOTypeByName(string name)
        {
            DOType type = null;
            if (!DOTypes.TryGetValue(name, out type))
            {
                return null;
            }

            return type;
        }

        /// <summary>
        /// Filters DOTypes by an exact, case-sensitive match of the cdc text. The Where query is
        /// deferred, so it runs over the dictionary each time the result is enumerated and reflects
        /// types added after the call.
        /// </summary>
        public IEnumerable<DOType> GetDOTypesForCDC(string cdc)
        {
            return DOTypes.Values.Where(x => x.CDC == cdc);
        }
        /// <summary>
        /// Selects every DOType that declares a member named ctlModel, whether that member is a DA
        /// or an SDO. Like GetDOTypesForCDC, the result is lazy and is evaluated again on every
        /// enumeration.
        /// </summary>
        public IEnumerable<DOType> GetDOTypesForCOs()
        {
            return DOTypes.Values.Where(x => x.MembersList.FirstOrDefault(y => y.Name == "ctlModel") != null);
        }

        /// <summary>
        /// Finds LN types with at least one member whose TypeObj is this exact DOType instance,
        /// compared by reference. It relies on TypeObj having been set, which in this class happens
        /// in the linking pass of Read.
        /// </summary>
        public IEnumerable<LNodeType> GetLNTypesWhichContain(DOType doType)
        {
            return LNTypes.Values.Where(x => x.MembersList.FirstOrDefault(y => y.TypeObj == doType) != null);
        }

        /// <summary>
        /// Loads the templates from a whole document and returns true only if every type parses and
        /// every reference resolves. On false, the dictionaries keep whatever was added before the
        /// failure. Calling Read twice on the same instance adds the same ids again, and
        /// Dictionary.Add then throws.
        /// </summary>
        public bool Read(XmlDocument doc)
        {
            // local-name() matches the element whatever its namespace prefix, and the leading //
            // searches the whole document. Both zero and several DataTypeTemplates sections are
            // rejected.
            XmlNodeList dataTypeTemplatesList = doc.SelectNodes("//*[local-name()='DataTypeTemplates']");
            if (dataTypeTemplatesList.Count != 1)
            {
                return false;
            }

            XmlNode dataTypeTemplatesNode = dataTypeTemplatesList[0];
            // First pass: each recognised child is parsed into its dictionary, with member types
            // still held as strings. Any other child node is skipped without error, and a failing
            // child ends the read at once.
            foreach (XmlNode child in dataTypeTemplatesNode.ChildNodes)
            {
                if (child.LocalName == "LNodeType")
                {
                    if (!ReadLNType(child))
                    {
                        return false;
                    }
                    continue;
                }
                else if (child.LocalName == "DOType")
                {
                    if (!ReadDOType(child))
                    {
                        return false;
                    }
                    continue;
                }
                else if (child.LocalName == "DAType")
                {
                    if (!ReadDAType(child))
                    {
                        return false;
                    }
                    continue;
                }
                else if (child.LocalName == "EnumType")
                {
                    if (!ReadEnumType(child))
                    {
                        return false;
                    }
                    continue;
                }
            }

            // Second pass starts only after every type is in a dictionary, so a type may refer to
            // one defined later in the file. Every LNodeType member must name an existing DOType
            // id; a single missing id fails the whole read.
            foreach (LNodeType type in LNTypes.Values)
            {
                foreach (TypeMember member in type.MembersList)
                {
                    string typeStr = member.TypeStr;
                    DOType doType = null;
                    if (!DOTypes.TryGetValue(typeStr, out doType))
                    {
                        return false;
                    }
                    member.TypeObj = doType;
                }
            }

            // DOType members link by kind: a DA goes to a DAType or an EnumType depending on its
            // bType, and an SDO goes to another DOType.
            foreach (DOType type in DOTypes.Values)
            {
                foreach (TypeMember member in type.MembersList)
                {
                    if (member.Type == TypeMember.MemberType.DA)
                    {
                        // For example, a DA with bType Struct and type "Vector" gets the DAType
                        // whose id is "Vector"; if no such id exists, the read fails.
                        if (member.BType == TypeMember.BasicType.Struct)
                        {
                            string typeStr = member.TypeStr;
                            DAType daType = null;
                            if (!DATypes.TryGetValue(typeStr, out daType))
                            {
                                return false;
                            }
                            member.TypeObj = daType;
                        }
                        else if (member.BType == TypeMember.BasicType.Enum)
                        {
                            string typeStr = member.TypeStr;
                            EnumType enumType = null;
                            if (!EnumTypes.TryGetValue(typeStr, out enumType))
                            {
                                return false;
                            }
                            member.TypeObj = enumType;
                        }
                        else if (member.TypeStr != null)
                        {
                            // Any other basic type must not carry a type attribute; a plain
                            // attribute that names a type is rejected.
                            return false;
                        }
                    }
                    else if (member.Type == TypeMember.MemberType.SDO)
                    {
                        // An SDO points at another DOType, which lets data objects nest.
                        string typeStr = member.TypeStr;
                        DOType doType = null;
                        if (!DOTypes.TryGetValue(typeStr, out doType))
                        {
                            return false;
                        }
                        member.TypeObj = doType;
                    }
                    else
                    {
                        // Member kinds other than DA and SDO are not accepted inside a DOType.
                        return false;
                    }
                }
            }

            // BDA members of a DAType link the same way as DA members, so a struct can contain
            // further structs or enums. Their member kind is not checked, because ReadDAType only
            // creates BDA members.
            foreach (DAType type in DATypes.Values)
            {
                foreach (TypeMember member in type.MembersList)
                {
                    if (member.BType == TypeMember.BasicType.Struct)
                    {
                        string typeStr = member.TypeStr;
                        DAType daType = null;
                        if (!DATypes.TryGetValue(typeStr, out daType))
                        {
                            return false;
                        }
                        member.TypeObj = daType;
                    }
                    else if (member.BType == TypeMember.BasicType.Enum)
                    {
                        string typeStr = member.TypeStr;
                        EnumType enumType = null;
                        if (!EnumTypes.TryGetValue(typeStr, out enumType))
                        {
                            return false;
                        }
                        member.TypeObj = enumType;
                    }
                    else if (member.TypeStr != null)
                    {
                        return false;
                    }
                }
            }
            // Reached only when every member of every type has either been linked or needs no
            // link.
            return true;
        }

        /// <summary>
        /// Parses one LNodeType element; id and lnClass are required, while iedType and desc are
        /// optional. The type is added to LNTypes only after all children parse, so a failed
        /// element leaves no entry behind.
        /// </summary>
        public bool ReadLNType(XmlNode typeNode)
        {
            XmlAttribute idNode = typeNode.Attributes["id"];
            XmlAttribute lnClassNode = typeNode.Attributes["lnClass"];
            XmlAttribute iedTypeNode = typeNode.Attributes["iedType"];
            XmlAttribute descNode = typeNode.Attributes["desc"];
            if (idNode == null || lnClassNode == null)
            {
                return false;
            }

            LNodeType type = new LNodeType();
            type.Id = idNode.Value;
            type.LnClass = lnClassNode.Value;
            if (iedTypeNode != null)
            {
                type.IedType = iedTypeNode.Value;
            }
            if (descNode != null)
            {
                type.Desc = descNode.Value;
            }

            foreach (XmlNode child in typeNode.ChildNodes)
            {
                // Text and Private children are allowed but not stored, so WriteXML does not
                // reproduce them.
                if (child.LocalName == "Text" || child.LocalName == "Private")
                {
                    continue;
                }
                else if (child.LocalName == "DO")
                {
                    // Each DO needs a name and a type; the type string is linked to a DOType
                    // later, in Read.
                    TypeMember member = new TypeMember();
                    member.Type = TypeMember.MemberType.DO;
                    XmlAttribute nameNode = child.Attributes["name"];
                    XmlAttribute typeNode1 = child.Attributes["type"];
                    XmlAttribute descNode1 = child.Attributes["desc"];
                    if (nameNode == null || typeNode1 == null)
                    {
                        return false;
                    }
                    member.Name = nameNode.Value;
                    member.TypeStr = typeNode1.Value;
                    if (descNode1 != null)
                    {
                        member.Desc = descNode1.Value;
                    }
                    // Each member goes into both collections: MembersList keeps document order for
                    // writing, and Members allows lookup by name. A repeated DO name makes
                    // Dictionary.Add throw instead of returning false.
                    type.MembersList.Add(member);
                    type.Members.Add(member.Name, member);
                }
                else
                {
                    // Any child other than Text, Private or DO rejects the whole element,
                    // including an XML comment, whose LocalName is #comment.
                    return false;
                }
            }

            // A duplicate id throws ArgumentException from Dictionary.Add rather than returning
            // false.
            LNTypes.Add(type.Id, type);
            return true;
        }

        /// <summary>
        /// Parses one DOType element with a required id and cdc. Children may be DA or SDO, and
        /// Text and Private are skipped. As in ReadLNType, the type is registered only after every
        /// child has succeeded.
        /// </summary>
        public bool ReadDOType(XmlNode typeNode)
        {
            XmlAttribute idNode = typeNode.Attributes["id"];
            XmlAttribute cdcNode = typeNode.Attributes["cdc"];
            XmlAttribute iedTypeNode = typeNode.Attributes["iedType"];
            XmlAttribute descNode = typeNode.Attributes["desc"];
            if (idNode == null || cdcNode == null)
            {
                return false;
            }

            DOType type = new DOType();
            type.Id = idNode.Value;
            type.CDC = cdcNode.Value;
            if (iedTypeNode != null)
            {
                type.IedType = iedTypeNode.Value;
            }
            if (descNode != null)
            {
                type.Desc = descNode.Value;
            }

            foreach (XmlNode child in typeNode.ChildNodes)
            {
                if (child.LocalName == "Text" || child.LocalName == "Private")
                {
                    continue;
                }

                // Created before the kind check so that the DA and SDO branches fill the same
                // object, which is registered after the branch.
                TypeMember member = new TypeMember();
                if (child.LocalName == "DA")
                {
                    member.Type = TypeMember.MemberType.DA;
                    XmlAttribute nameNode = child.Attributes["name"];
                    XmlAttribute bTypeNode = child.Attributes["bType"];
                    XmlAttribute typeNode1 = child.Attributes["type"];
                    // name and bType are required. type is optional here, and whether it fits
                    // bType is checked during Read's linking pass.
                    if (nameNode == null || bTypeNode == null)
                    {
                        return false;
                    }
                    member.Name = nameNode.Value;
                    // A bType that ParseBasicType does not accept fails the element.
                    if (!member.ParseBasicType(bTypeNode.Value))
                    {
                        return false;
                    }
                    if (typeNode1 != null)
                    {
                        member.TypeStr = typeNode1.Value;
                    }
                    XmlAttribute countNode = child.Attributes["count"];
                    if (countNode != null)
                    {
                        int value = 0;
                        // count must parse as an int; for example, "3" is accepted and "three"
                        // rejects the element.
                        if (!int.TryParse(countNode.Value, out value))
                        {
                            return false;
                        }
                        member.Count = value;
                    }
                    // countNode is reused for the remaining optional attributes; fc and sAddr are
                    // copied as text without checks.
                    countNode = child.Attributes["fc"];
                    if (countNode != null)
                    {
                        member.Fc = countNode.Value;
                    }
                    countNode = child.Attributes["sAddr"];
                    if (countNode != null)
                    {
                        member.SAddr = countNode.Value;
                    }
                    countNode = child.Attributes["dchg"];
                    if (countNode != null)
                    {
                        bool dchg = false;
                        // bool.TryParse accepts only true or false, ignoring case, so a value such
                        // as 1 rejects the element.
                        if (!bool.TryParse(countNode.Value, out dchg))
                        {
                            return false;
                        }
                        member.DataChange = dchg;
                    }
                    // qchg and dupd are parsed the same way as dchg, into QualityChange and
                    // DataUpdate.
                    countNode = child.Attributes["qchg"];
                    if (countNode != null)
                    {
                        bool dchg = false;
                        if (!bool.TryParse(countNode.Value, out dchg))
                        {
                            return false;
                        }
                        member.QualityChange = dchg;
                    }
                    countNode = child.Attributes["dupd"];
                    if (countNode != null)
                    {
                        bool dchg = false;
                        if (!bool.TryParse(countNode.Value, out dchg))
                        {
                            return false;
                        }
                        member.DataUpdate = dchg;
                    }
                    countNode = child.Attributes["valKind"];
                    if (countNode != null)
                    {
                        // valKind must be accepted by ParseValueKind, or the element fails.
                        if (!member.ParseValueKind(countNode.Value))
                        {
                            return false;
                        }
                    }
                    countNode = child.Attributes["desc"];
                    if (countNode != null)
                    {
                        member.Desc = countNode.Value;
                    }

                    // Only direct Val children are read. Each one overwrites Value, so when there
                    // are several the last one's text is kept.
                    foreach (XmlNode valNode in child.SelectNodes("./*[local-name()='Val']"))
                    {
                        member.Value = valNode.InnerText;
                    }
                    // Each ProtNs child becomes a ProtNS holding its type attribute and its text.
                    // The list is created on the first entry, so ProntNs stays null for a DA with
                    // none, which DOType.WriteXML checks before writing.
                    foreach (XmlNode protNs in child.SelectNodes("./*[local-name()='ProtNs']"))
                    {
                        ProtNS protNs1 = new ProtNS();
                        protNs1.Type = protNs.Attributes["type"].Value;
                        protNs1.Ns = protNs.InnerText;
                        if (member.ProntNs == null)
                        {
                            member.ProntNs = new List<ProtNS>();
                        }
                        member.ProntNs.Add(protNs1);
                    }
                }
                else if (child.LocalName == "SDO")
                {
                    member.Type = TypeMember.MemberType.SDO;
                    XmlAttribute nameNode = child.Attributes["name"];
                    XmlAttribute typeNode1 = child.Attributes["type"];
                    // An SDO needs both name and type; it carries no bType, fc, flags or value.
                    if (nameNode == null || typeNode1 == null)
                    {
                        return false;
                    }
                    member.Name = nameNode.Value;
                    member.TypeStr = typeNode1.Value;
                    XmlAttribute countNode = child.Attributes["count"];
                    if (countNode != null)
                    {
                        int value = 0;
                        if (!int.TryParse(countNode.Value, out value))
                        {
                            return false;
                        }
                        member.Count = value;
                    }
                    countNode = child.Attributes["desc"];
                    if (countNode != null)
                    {
                        member.Desc = countNode.Value;
                    }
                }
                else
                {
                    return false;
                }
                // Members is keyed by name, so a repeated member name throws from Dictionary.Add.
                type.MembersList.Add(member);
                type.Members.Add(member.Name, member);
            }

            // A duplicate DOType id throws from Dictionary.Add.
            DOTypes.Add(type.Id, type);
            return true;
        }

        /// <summary>
        /// Parses one DAType element, which needs only an id. Its children are BDA members plus
        /// ProtNs entries that belong to the type itself. Members are read like DA members of a
        /// DOType, but without fc or the dchg, qchg and dupd flags.
        /// </summary>
        public bool ReadDAType(XmlNode typeNode)
        {
            XmlAttribute idNode = typeNode.Attributes["id"];
            XmlAttribute iedTypeNode = typeNode.Attributes["iedType"];
            XmlAttribute descNode = typeNode.Attributes["desc"];
            if (idNode == null)
            {
                return false;
            }

            DAType type = new DAType();
            type.Id = idNode.Value;
            if (iedTypeNode != null)
            {
                type.IedType = iedTypeNode.Value;
            }
            if (descNode != null)
            {
                type.Desc = descNode.Value;
            }

            foreach (XmlNode child in typeNode.ChildNodes)
            {
                if (child.LocalName == "Text" || child.LocalName == "Private")
                {
                    continue;
                }

                TypeMember member = new TypeMember();
                if (child.LocalName == "BDA")
                {
                    member.Type = TypeMember.MemberType.BDA;
                    XmlAttribute nameNode = child.Attributes["name"];
                    XmlAttribute bTypeNode = child.Attributes["bType"];
                    XmlAttribute typeNode1 = child.Attributes["type"];
                    // name and bType are required; whether a type attribute fits bType is checked
                    // later, in Read.
                    if (nameNode == null || bTypeNode == null)
                    {
                        return false;
                    }
                    member.Name = nameNode.Value;
                    if (!member.ParseBasicType(bTypeNode.Value))
                    {
                        return false;
                    }
                    if (typeNode1 != null)
                    {
                        member.TypeStr = typeNode1.Value;
                    }
                    XmlAttribute countNode = child.Attributes["count"];
                    if (countNode != null)
                    {
                        int value = 0;
                        if (!int.TryParse(countNode.Value, out value))
                        {
                            return false;
                        }
                        member.Count = value;
                    }
                    countNode = child.Attributes["sAddr"];
                    if (countNode != null)
                    {
                        member.SAddr = countNode.Value;
                    }
                    countNode = child.Attributes["valKind"];
                    if (countNode != null)
                    {
                        if (!member.ParseValueKind(countNode.Value))
                        {
                            return false;
                        }
                    }
                    countNode = child.Attributes["desc"];
                    if (countNode != null)
                    {
                        member.Desc = countNode.Value;
                    }
                    // As for DA, the last direct Val child wins.
                    foreach (XmlNode valNode in child.SelectNodes("./*[local-name()='Val']"))
                    {
                        member.Value = valNode.InnerText;
                    }
                }
                else if (child.LocalName == "ProtNs")
                {
                    // ProtNs at this level is stored on the DAType, not on a member.
                    ProtNS protNs1 = new ProtNS();
                    protNs1.Type = child.Attributes["type"].Value;
                    protNs1.Ns = child.InnerText;
                    if (type.ProtNs == null)
                    {
                        type.ProtNs = new List<ProtNS>();
                    }
                    type.ProtNs.Add(protNs1);
                    // continue skips the member registration below, since no member was built for
                    // this child.
                    continue;
                }
                else
                {
                    return false;
                }
                // Reached only for BDA children.
                type.MembersList.Add(member);
                type.Members.Add(member.Name, member);
            }

            // A duplicate DAType id throws from Dictionary.Add.
            DATypes.Add(type.Id, type);
            return true;
        }

        /// <summary>
        /// Parses one EnumType element into a map from ord number to literal text. id is required,
        /// and any child other than EnumVal, Text or Private fails the element.
        /// </summary>
        public bool ReadEnumType(XmlNode typeNode)
        {
            XmlAttribute idNode = typeNode.Attributes["id"];
            XmlAttribute descNode = typeNode.Attributes["desc"];
            if (idNode == null)
            {
                return false;
            }

            EnumType type = new EnumType();
            type.Id = idNode.Value;
            if (descNode != null)
            {
                type.Desc = descNode.Value;
            }

            foreach (XmlNode child in typeNode.ChildNodes)
            {
                if (child.LocalName == "Text" || child.LocalName == "Private")
                {
                    continue;
                }

                if (child.LocalName == "EnumVal")
                {
                    XmlAttribute ordNode = child.Attributes["ord"];
                    int ord = 0;
                    // ord must parse as an int; for example, ord "2" with text "off" stores
                    // Values[2] = "off".
                    if (!int.TryParse(ordNode.Value, out ord))
                    {
                        return false;
                    }

                    // A repeated ord makes Dictionary.Add throw.
                    type.Values.Add(ord, child.InnerText);
                }
                else
                {
                    return false;
                }
            }

            EnumTypes.Add(type.Id, type);
            return true;
        }
    }

    /// <summary>
    /// Struct type whose BDA members are held in the inherited MembersList and Members collections,
    /// plus an optional list of type-level ProtNs entries.
    /// </summary>
    public class DAType : DataTypeNode
    {
        public string IedType { get; set; }
        public string Desc { get; set; }
        /// <summary>
        /// Null until ReadDAType meets the first ProtNs child; WriteXML writes entries only when it
        /// is set.
        /// </summary>
        public List<ProtNS> ProtNs { get; set; }

        /// <summary>
        /// Fills the inherited collections so that ReadDAType can add members straight away.
        /// </summary>
        public DAType()
        {
            MembersList = new List<TypeMember>();
            Members = new Dictionary<string, TypeMember>();
        }


        /// <summary>
        /// Writes a DAType element with id and optional iedType and desc, then one BDA element per
        /// member in list order, then the ProtNs entries. Null members and entries are skipped.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("DAType");
            writer.WriteAttributeString("id", Id);
            if (IedType != null)
            {
                writer.WriteAttributeString("iedType", IedType);
            }
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            if (MembersList != null)
            {
                int count = MembersList.Count;
                for (int index = 0; index < count; index++)
                {
                    TypeMember bDA = MembersList[index];
                    if (bDA != null)
                    {
                        writer.WriteStartElement("BDA");
                        writer.WriteAttributeString("name", bDA.Name);
                        // bType and valKind are written with the enum's ToString, which gives the
                        // name of the enum value.
                        writer.WriteAttributeString("bType", bDA.BType.ToString());
                        if (bDA.TypeStr != null)
                        {
                            writer.WriteAttributeString("type", bDA.TypeStr);
                        }
                        // count is written only for values of zero or more; a negative Count
                        // leaves the attribute out.
                        if (bDA.Count >= 0)
                        {
                            writer.WriteAttributeString("count", bDA.Count.ToString());
                        }
                        if (bDA.SAddr != null)
                        {
                            writer.WriteAttributeString("sAddr", bDA.SAddr);
                        }
                        if (bDA.ValKind != TypeMember.ValueKind.NONE)
                        {
                            writer.WriteAttributeString("valKind", bDA.ValKind.ToString());
                        }
                        if (bDA.Desc != null)
                        {
                            writer.WriteAttributeString("desc", bDA.Desc);
                        }
                        writer.WriteEndElement();
                    }
                }
            }
            // ProtNs entries always come after all BDA elements, whatever their order in the
            // source.
            if (ProtNs != null)
            {
                int count1 = ProtNs.Count;
                for (int index = 0; index < count1; index++)
                {
                    ProtNS prot = ProtNs[index];
                    if (prot != null)
                    {
                        writer.WriteStartElement("ProtNs");
                        writer.WriteAttributeString("type", prot.Type);
                        writer.WriteString(prot.Ns);
                        writer.WriteEndElement();
                    }
                }
            }
            writer.WriteEndElement();
        }
    }
    /// <summary>
    /// DOI: data instance. Holds specific values for DO
    /// </summary>
    public class DOI : SCLNode
    {
        public LN Parent { get; set; }
        /// <summary>
        /// Must be set before GetDOIType is called; the DOI name is looked up among this type's
        /// members.
        /// </summary>
        public LNodeType ParentTypeObj { get; set; }
        public string Name { get; set; }
        public string Desc { get; set; }
        /// <summary>
        /// Child instance nodes, written in order by WriteXML; null entries are skipped.
        /// </summary>
        public List<SCLNode> Children { get; set; } = new List<SCLNode>();
        public int Index { get; set; } = -1;
        /// <summary>
        /// Set by GetDOIType to the DOType of the matching member, or to null when that member's
        /// type is not a DOType.
        /// </summary>
        public DOType TypeObj { get; set; }

        /// <summary>
        /// Writes a DOI element with name and optional desc, then lets each non-null child write
        /// itself inside it.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("DOI");
            writer.WriteAttributeString("name", Name);
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            int count = Children.Count;
            for (int index = 0; index < count; index++)
            {
                SCLNode child = Children[index];
                if (child != null)
                {
                    child.WriteXML(writer, settings);
                }
            }
            writer.WriteEndElement();
        }
    }
    /// <summary>
    /// Data object type whose DA and SDO members are held both in the ordered MembersList and in
    /// the name-keyed Members map.
    /// </summary>
    public class DOType : DataTypeNode
    {
        public DOType()
        {
            MembersList = new List<TypeMember>();
            Members = new Dictionary<string, TypeMember>();
        }

        public string IedType { get; set; }
        /// <summary>
        /// Text of the cdc attribute; it is required by ReadDOType and written unconditionally by
        /// WriteXML.
        /// </summary>
        public string CDC { get; set; }
        public string Desc { get; set; }

        /// <summary>
        /// Writes a DOType element and then each DA or SDO member in list order; null members are
        /// skipped.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("DOType");
            writer.WriteAttributeString("id", Id);
            writer.WriteAttributeString("cdc", CDC);
            if (IedType != null)
            {
                writer.WriteAttributeString("iedType", IedType);
            }
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            if (MembersList != null)
            {
                int count = MembersList.Count;
                for (int index = 0; index < count; index++)
                {
                    TypeMember member = MembersList[index];
                    if (member != null)
                    {
                        if (member.Type == TypeMember.MemberType.DA)
                        {
                            writer.WriteStartElement("DA");
                            writer.WriteAttributeString("name", member.Name);
                            writer.WriteAttributeString("bType", member.BType.ToString());
                            if (member.TypeStr != null)
                            {
                                writer.WriteAttributeString("type", member.TypeStr);
                            }
                            if (member.Count >= 0)
                            {
                                writer.WriteAttributeString("count", member.Count.ToString());
                            }
                            if (member.Fc != null)
                            {
                                writer.WriteAttributeString("fc", member.Fc);
                            }
                            // The nullable flags are written only when set. bool.ToString gives
                            // True or False, so ToLower produces the lower-case spelling, which
                            // bool.TryParse in ReadDOType reads back.
                            if (member.DataChange != null)
                            {
                                string value = member.DataChange.Value.ToString().ToLower();
                                writer.WriteAttributeString("dchg", value);
                            }
                            if (member.QualityChange != null)
                            {
                                string value = member.QualityChange.Value.ToString().ToLower();
                                writer.WriteAttributeString("qchg", value);
                            }
                            if (member.DataUpdate != null)
                            {
                                string value = member.DataUpdate.Value.ToString().ToLower();
                                writer.WriteAttributeString("dupd", value);
                            }
                            if (member.SAddr != null)
                            {
                                writer.WriteAttributeString("sAddr", member.SAddr);
                            }
                            if (member.ValKind != TypeMember.ValueKind.NONE)
                            {
                                writer.WriteAttributeString("valKind", member.ValKind.ToString());
                            }
                            if (member.Desc != null)
                            {
                                writer.WriteAttributeString("desc", member.Desc);
                            }
                            // The stored Val text becomes a child element after the attributes,
                            // followed by any ProtNs children.
                            if (member.Value != null)
                            {
                                writer.WriteStartElement("Val");
                                writer.WriteString(member.Value);
                                writer.WriteEndElement();
                            }
                            if (member.ProntNs != null)
                            {
                                int count1 = member.ProntNs.Count;
                                for (int index1 = 0; index1 < count1; index1++)
                                {
                                    ProtNS prot = member.ProntNs[index1];
                                    writer.WriteStartElement("ProtNs");
                                    writer.WriteAttributeString("type", prot.Type);
                                    writer.WriteString(prot.Ns);
                                    writer.WriteEndElement();
                                }
                            }
                            writer.WriteEndElement();
                        }
                        else if (member.Type == TypeMember.MemberType.SDO)
                        {
                            // SDO elements carry only name, type, count and desc.
                            writer.WriteStartElement("SDO");
                            writer.WriteAttributeString("name", member.Name);
                            writer.WriteAttributeString("type", member.TypeStr);
                            if (member.Count >= 0)
                            {
                                writer.WriteAttributeString("count", member.Count.ToString());
                            }
                            if (member.Desc != null)
                            {
                                writer.WriteAttributeString("desc", member.Desc);
                            }
                            writer.WriteEndElement();
                        }
                        else
                        {
                            // A member of any other kind is not written; a warning is logged
                            // instead.
                            VelraBex.Common.EPLogger.Current.Warn(VelraBex.Infrastructure.Enums.LogPrefix.DataModel, "DOType.WriteXML  E 130", null, new object[] { writer, settings });
                        }
                    }
                }
            }
            writer.WriteEndElement();
        }
    }
    /// <summary>
    /// Enumeration type that maps each ord number to its literal.
    /// </summary>
    public class EnumType : DataTypeNode
    {
        /// <summary>
        /// Filled by ReadEnumType; the dictionary allows only one literal per ord.
        /// </summary>
        public Dictionary<int, string> Values { get; } = new Dictionary<int, string>();
        public string Desc { get; set; }

        /// <summary>
        /// Writes one EnumVal per entry, with ord as an attribute and the literal as text.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("EnumType");
            writer.WriteAttributeString("id", Id);
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }

            // Entries come out in the dictionary's enumeration order; the ords are not sorted
            // here.
            foreach (int ord in Values.Keys)
            {
                string value = Values[ord];
                writer.WriteStartElement("EnumVal");
                writer.WriteAttributeString("ord", ord.ToString());
                writer.WriteString(value);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// Logical node type whose members are DO entries, which Read links to DOType objects.
    /// </summary>
    public class LNodeType : DataTypeNode
    {
        public LNodeType()
        {
            MembersList = new List<TypeMember>();
            Members = new Dictionary<string, TypeMember>();
        }

        public string IedType { get; set; }
        /// <summary>
        /// Required by ReadLNType and written unconditionally by WriteXML.
        /// </summary>
        public string LnClass { get; set; }
        public string Desc { get; set; }

        /// <summary>
        /// Writes an LNodeType element and one DO element per non-null member, with name and type,
        /// plus a Val child when the member holds a value.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("LNodeType");
            writer.WriteAttributeString("id", Id);
            writer.WriteAttributeString("lnClass", LnClass);
            if (IedType != null)
            {
                writer.WriteAttributeString("iedType", IedType);
            }
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            if (MembersList != null)
            {
                int count = MembersList.Count;
                for (int index = 0; index < count; index++)
                {
                    TypeMember member = MembersList[index];
                    if (member != null)
                    {
                        writer.WriteStartElement("DO");
                        writer.WriteAttributeString("name", member.Name);
                        writer.WriteAttributeString("type", member.TypeStr);
                        if (member.Value != null)
                        {
                            writer.WriteStartElement("Val");
                            writer.WriteString(member.Value);
                            writer.WriteEndElement();
                        }
                        writer.WriteEndElement();
                    }
                }
            }
            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// One ProtNs entry: Type holds the element's type attribute and Ns its text content. DA
    /// members and DATypes both keep lists of these.
    /// </summary>
    public class ProtNS
    {
        public string Type { get; set; }
        public string Ns { get; set; }
    }
}
