/*
 * Logical node model that splits a name such as "MeasMMXU12" into a prefix, a four-character class
 * and a numeric instance. It can rebuild the name from those parts, and it writes an LN element
 * followed by its DOIs.
 */
using System.Collections.Generic;
using System.Xml;

namespace DataModel.iec61850
{
    public class LN : SCLNode
    {
        #region Enums

        public enum Const
        {
            ClassLen = 4
        }

        #endregion

        #region Properties

        public List<DOI> DoIs { get; } = new List<DOI>();

        public LD Parent { get; set; }
        public string Name { get; set; }
        public string LnPrefix { get; set; }
        public string LnClass { get; set; }
        public string LnInst { get; set; }
        public string LnType { get; set; }
        public string Desc { get; set; }
        public LNodeType TypeObj { get; set; }

        #endregion

        #region Methods

        public bool ParseName(string name)
        {
            // Name is stored before parsing, so it is kept even when the split fails, and the
            // parts then keep their old values.
            Name = name;
            if (!ParseName(name, out string prefix, out string lnClass, out string lnInst))
            {
                return false;
            }
            LnPrefix = prefix;
            LnClass = lnClass;
            LnInst = lnInst;
            return true;
        }

        public void ComposeName()
        {
            // A null prefix is left out, and an empty prefix gives the same result; for example,
            // class "XCBR" and instance "1" give "XCBR1".
            if (LnPrefix != null)
            {
                Name = string.Format("{0:s}{1:s}{2:s}", LnPrefix, LnClass, LnInst);
                return;
            }
            Name = string.Format("{0:s}{1:s}", LnClass, LnInst);
        }

        public static bool ParseName(string name, out string prefix, out string lnClass, out string lnInst)
        {
            prefix = null;
            lnClass = null;
            lnInst = null;
            int i = name.Length - 1;
            // Walks back over trailing digits. For "MeasMMXU12" this stops at index 7, and the
            // increment below moves the instance start to 8.
            while (i >= 0 && char.IsNumber(name[i]))
            {
                i--;
            }
            i++;
            string inst = name.Substring(i);
            // A name with no trailing digits has no instance and is rejected.
            if (inst.Length < 1)
            {
                return false;
            }
            // Needs four characters before the instance. "MeasMMXU12" gives i = 4, class "MMXU"
            // and prefix "Meas". "XCBR1" gives an empty, not null, prefix. "XBR1" fails.
            i -= (int)Const.ClassLen;
            if (i < 0)
            {
                return false;
            }
            string lnclass = name.Substring(i, (int)Const.ClassLen);
            string value = name.Substring(0, i);
            prefix = value;
            lnClass = lnclass;
            lnInst = inst;
            return true;
        }

        public override string ToString()
        {
            if (LnPrefix != null)
            {
                return string.Format("LN {0:s}{1:s}{2:s}", LnPrefix, LnClass, LnInst);
            }
            return string.Format("LN {0:s}{1:s}", LnClass, LnInst);
        }

        public override void WriteXML(XmlWriter writer, SCLSettings settings)
        {
            writer.WriteStartElement("LN");
            writer.WriteAttributeString("prefix", LnPrefix);
            writer.WriteAttributeString("lnClass", LnClass);
            writer.WriteAttributeString("inst", LnInst);
            writer.WriteAttributeString("lnType", LnType);
            if (Desc != null)
            {
                writer.WriteAttributeString("desc", Desc);
            }
            // Null DOI entries are skipped; the rest are written in list order inside the LN
            // element.
            for (int i = DoIs.Count, iI = 0; iI < i; iI++)
            {
                DOI doi = DoIs[iI];
                if (doi != null)
                {
                    doi.WriteXML(writer, settings);
                }
            }
            writer.WriteEndElement();
        }

        #endregion
    }
}
