/*
 * One data reference used as a dataset entry: LD instance, LN prefix, class and instance, DO and
 * sub-DO names, DA name and functional constraint, plus an optional index. It fills these fields
 * from an object reference string or from an FCDA XML node, and writes the non-null ones back as
 * an FCDA element. Both readers assign fields as they go, so a false result can leave earlier
 * fields already set.
 */
using System;
using System.Xml;

namespace DataModel.iec61850
{
    public class FCDA : SCLNode
    {
        #region Constructors

        public FCDA() { }

        /// <summary>
        /// Copies every address part but not Index, which stays at its default of -1.
        /// </summary>
        public FCDA(FCDA fcda)
        {
            LdInst = fcda.LdInst;
            LnPrefix = fcda.LnPrefix;
            LnClass = fcda.LnClass;
            LnInst = fcda.LnInst;
            DoName = fcda.DoName;
            SubDoName = fcda.SubDoName;
            DaName = fcda.DaName;
            FC = fcda.FC;
        }

        #endregion

        #region Properties

        public int Index { get; set; } = -1;

        public string LdInst { get; set; }
        public string LnPrefix { get; set; }
        public string LnClass { get; set; }
        public string LnInst { get; set; }
        public string DoName { get; set; }
        public string SubDoName { get; set; }
        public string DaName { get; set; }
        public string FC { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Walks a reference of the form LD/LN.DO.sub.DA(FC). For "LD1/XCBR1.Pos.stVal(ST)" it sets
        /// LdInst "LD1", an empty prefix, class "XCBR", instance "1", DoName "Pos", DaName "stVal"
        /// and FC "ST". A null reference returns false.
        /// </summary>
        public bool ParseObjRef(string objref)
        {
            if (objref == null)
            {
                return false;
            }
            string value = null;
            int sep = objref.IndexOf('/');
            // Without a slash, LdInst keeps whatever value it already had.
            if (sep >= 0)
            {
                value = objref.Substring(0, sep);
                LdInst = value;
                objref = objref.Substring(sep + 1);
            }
            sep = objref.IndexOf('.');
            // A reference with no dot names only the LN, and the DO, DA and FC fields are left
            // untouched.
            if (sep < 0)
            {
                // There is no DOI specified, IEC 61850-8-1:2004 Annex E
                // In this case the logical nodes name is the value of preceingValue
                if (!LN.ParseName(objref, out string prefix, out string lnClass, out string lnInst))
                {
                    return false;
                }
                LnPrefix = prefix;
                LnClass = lnClass;
                LnInst = lnInst;
                return true;
            }
            value = objref.Substring(0, sep);
            if (!LN.ParseName(value, out string prefix1, out string lnClass1, out string lnInst1))
            {
                return false;
            }
            LnPrefix = prefix1;
            LnClass = lnClass1;
            LnInst = lnInst1;
            objref = objref.Substring(sep + 1);
            sep = objref.IndexOf('.');
            if (sep < 0)
            {
                DoName = objref;
                return true;
            }
            DoName = objref.Substring(0, sep);
            objref = objref.Substring(sep + 1);
            // Everything between the DO name and the last dot is kept as one sub-DO string, so
            // "Pos.a.b.stVal" gives SubDoName "a.b" and DaName "stVal".
            sep = objref.LastIndexOf('.');
            if (sep >= 0)
            {
                SubDoName = objref.Substring(0, sep);
                objref = objref.Substring(sep + 1);
            }
            sep = objref.IndexOf('(');
            if (sep < 0)
            {
                DaName = objref;
                return true;
            }
            DaName = objref.Substring(0, sep);
            objref = objref.Substring(sep + 1);
            // An opening parenthesis without a closing one at the very end, such as "stVal(ST",
            // fails after DaName has already been set.
            if (objref.Length == 0 || objref[objref.Length - 1] != ')')
            {
                return false;
            }
            FC = objref.Substring(0, objref.Length - 1);
            return true;
        }
        /// <summary>
        /// Every attribute is optional except fc. A missing fc, or an ix that isn't an integer,
        /// returns false; absent attributes leave their fields unchanged.
        /// </summary>
        public bool ReadXML(XmlNode node)
        {
            XmlAttribute attr = node.Attributes["ldInst"];
            if (attr != null)
            {
                LdInst = attr.Value;
            }

            attr = node.Attributes["prefix"];
            if (attr != null)
            {
                LnPrefix = attr.Value;
            }

            attr = node.Attributes["lnClass"];
            if (attr != null)
            {
                LnClass = attr.Value;
            }

            attr = node.Attributes["lnInst"];
            if (attr != null)
            {
                LnInst = attr.Value;
            }

            attr = node.Attributes["doName"];
            if (attr != null)
            {
                DoName = attr.Value;
            }

            attr = node.Attributes["daName"];
            if (attr != null)
            {
                DaName = attr.Value;
            }

            attr = node.Attributes["fc"];
            if (attr == null)
            {
                return false;
            }
            FC = attr.Value;
            attr = node.Attributes["ix"];
            if (attr != null)
            {
                if (!int.TryParse(attr.Value, out int index))
                {
                    return false;
                }
                Index = index;
            }
            return true;
        }
        /// <summary>
        /// Writes only non-null fields, in a fixed order; SubDoName and Index are not written.
        /// </summary>
        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("FCDA");
            if (LdInst != null)
            {
                writer.WriteAttributeString("ldInst", LdInst);
            }
            if (LnPrefix != null)
            {
                writer.WriteAttributeString("prefix", LnPrefix);
            }
            if (LnClass != null)
            {
                writer.WriteAttributeString("lnClass", LnClass);
            }
            if (LnInst != null)
            {
                writer.WriteAttributeString("lnInst", LnInst);
            }
            if (DoName != null)
            {
                writer.WriteAttributeString("doName", DoName);
            }
            if (DaName != null)
            {
                writer.WriteAttributeString("daName", DaName);
            }
            if (FC != null)
            {
                writer.WriteAttributeString("fc", FC);
            }
            writer.WriteEndElement();
        }

        #endregion
    }
}
