/*
 * Wraps the DataTypeTemplates element of one SCL document, looking up LNodeType, DOType, DAType
 * and EnumType entries by id and inserting copies of DAType and EnumType entries. Every member
 * uses the element captured by the constructor, so the document needs a DataTypeTemplates element.
 */
using System;
using System.Linq;
using System.Xml.Linq;

namespace FPNLib.Helpers
{
    class SCLDataTypeTemplate
    {
        private XElement DttElem;
        private XNamespace NameSpace;

        private SCLDataTypeTemplate()
        { 
        }

        public SCLDataTypeTemplate(XDocument sclDoc)
        {
            this.NameSpace = sclDoc.Root.Name.Namespace;
            this.DttElem = sclDoc.Descendants(sclDoc.Root.Name.Namespace + "DataTypeTemplates").FirstOrDefault();
        }

        public XElement GetDttElement()
        {
            return this.DttElem;
        }

        public XElement GetLnTypeElement(string lnType)
        {
            // SingleOrDefault returns null when no LNodeType has this id and throws
            // InvalidOperationException when two share it; the other lookups behave the same way.
            return DttElem.Elements(this.NameSpace + "LNodeType").Where(x => (string)x.Attribute("id") == lnType).SingleOrDefault();
        }

        public XElement GetDoTypeElement(string id)
        {
            return DttElem.Elements(this.NameSpace + "DOType").Where(x => (string)x.Attribute("id") == id).SingleOrDefault();
        }

        public String GetTypeAttrOfDO(string lnType, string doName)
        {
            // Throws NullReferenceException when the LNodeType or the named DO is missing, and
            // returns null when the DO has no type attribute.
            return (String)this.GetLnTypeElement(lnType).Elements(this.NameSpace + "DO").Where(x => (string)x.Attribute("name") == doName).SingleOrDefault().Attribute("type");
        }

        public XElement GetDaTypeElement(string id)
        {
            return DttElem.Elements(this.NameSpace + "DAType").Where(x => (string)x.Attribute("id") == id).SingleOrDefault();
        }

        public XElement GetEnumTypeElement(string id)
        {
            return DttElem.Elements(this.NameSpace + "EnumType").Where(x => (string)x.Attribute("id") == id).SingleOrDefault();
        }

        public void AddDaTypeElement(XElement daTypeElem)
        {
            // Inserts a copy after the last DAType, or after the last DOType when no DAType exists
            // yet, keeping DATypes grouped after the DOTypes; copying leaves the caller's element
            // where it is.
            if (DttElem.Descendants(this.NameSpace + "DAType").Any())
            {
                (DttElem.Descendants(this.NameSpace + "DAType").Last()).AddAfterSelf(new XElement(daTypeElem));
            }
            else
            {
                (DttElem.Descendants(this.NameSpace + "DOType").Last()).AddAfterSelf(new XElement(daTypeElem));
            }
        }

        public void AddEnumTypeElement(XElement etypeElem)
        {
            if (DttElem.Descendants(this.NameSpace + "EnumType").Any())
            {
                (DttElem.Descendants(this.NameSpace + "EnumType").Last()).AddAfterSelf(new XElement(etypeElem));
            }
            else
            {
                DttElem.Add(new XElement(etypeElem));
            }
        }
    }
}
