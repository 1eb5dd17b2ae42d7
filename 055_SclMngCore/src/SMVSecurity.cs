/*
 * Models an SMVSecurity element of an SCL document as an SclElement over an XElement. It exposes
 * four attributes (desc, name, serialNumber, xferNumber) as string properties and keeps four child
 * collections: Text, Private, Subject and IssuerName. Items are built through CreateAndAddToList,
 * called from LoadAndCreateList while reading a parent's XML or from Duplicate. That method
 * registers the attribute definitions, runs the constructor (which attaches the item to its
 * parent), inserts the item into the caller's list and then loads the child collections from the
 * same node.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// The four child lists stay null until CreateAndAddToList assigns them, so the Add, Remove and
    /// Get members need an item created through that method.
    /// </summary>
    public class SMVSecurity : SclElement
    {
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> Texts;
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> Privates;
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> Subjects;
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> IssuerNames;

        /// <summary>
        /// XElement.Value joins the text of the element and all its descendants; attributes are not
        /// included.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // The new text is routed through SclOperation.EChange with this element's change-set
            // value and number, not assigned to the XElement here.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAdesc
        {
            // Each property maps to one attribute keyed by an SclDef name; the same four names are
            // registered as attribute definitions in CreateAndAddToList.
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }

        public string SclAname
        {
            get { return GetAttribute(SclDef.SCL_A_name); }
            set { SetAttribute(SclDef.SCL_A_name, value); }
        }

        public string SclAserialNumber
        {
            get { return GetAttribute(SclDef.SCL_A_serialNumber); }
            set { SetAttribute(SclDef.SCL_A_serialNumber, value); }
        }

        public string SclAxferNumber
        {
            get { return GetAttribute(SclDef.SCL_A_xferNumber); }
            set { SetAttribute(SclDef.SCL_A_xferNumber, value); }
        }

        public AccessPoint GetAccessPoint()
        {
            // Null when there is no parent or the parent is not an AccessPoint.
            return GetParent() as AccessPoint;
        }

        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            // createXElement is passed as true and elementMng as null; the loading path in
            // LoadAndCreateList uses the default false instead.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // The entry leaves the typed list first, then RemoveChild detaches it and its returned
            // XElement is handed back.
            Texts.Remove(text);
            return RemoveChild(text);
        }

        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            return RemoveChild(@private);
        }

        public Subject AddSubject(XElement node, Subject reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            return Subject.CreateAndAddToList(this, node, Subjects, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSubject(Subject subject)
        {
            Subjects.Remove(subject);
            return RemoveChild(subject);
        }

        public IssuerName AddIssuerName(XElement node, IssuerName reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return IssuerName.CreateAndAddToList(this, node, IssuerNames, true, reference, positionReference, null ,referenceNoTyped);
        }

        public XElement RemoveIssuerName(IssuerName issuerName)
        {
            IssuerNames.Remove(issuerName);
            return RemoveChild(issuerName);
        }

        public Text GetText()
        {
            Text text = null;
            // A result comes back only when exactly one Text is held; zero entries or two and more
            // give null.
            if (Texts.Count() == 1)
                text = Texts.First() as Text;
            return text;
        }

        public System.Collections.ObjectModel.ReadOnlyCollection<Private> GetPrivates()
        {
            // Copies into a new typed list, so the caller gets a read-only snapshot; an entry that
            // is not a Private shows up as null.
            var lx = new List<Private>();
            foreach (var x in Privates)
            {
                lx.Add(x as Private);
            }
            return lx.AsReadOnly();
        }

        public Subject GetSubject()
        {
            Subject subject = null;
            if (Subjects.Count() == 1)
                subject = Subjects.First() as Subject;
            return subject;
        }

        public IssuerName GetIssuerName()
        {
            IssuerName issuerName = null;
            if (IssuerNames.Count() == 1)
                issuerName = IssuerNames.First() as IssuerName;
            return issuerName;
        }

        public SMVSecurity Duplicate(SclElement sclElement = null, SMVSecurity reference = null, SclPosition positionReference = SclPosition.After)
        {
            SMVSecurity item = null;
            // The copy goes to sclElement when given, otherwise to this element's own parent; with
            // neither, null is returned.
            var host = sclElement == null ? GetParent() : sclElement;
            if (host != null)
            {
                // If the host has no list under the SMVSecurity name, nothing is copied and null
                // is returned.
                var sMVSecuritys = host.GetList(SclDef.SCL_E_SMVSecurity);
                if (sMVSecuritys != null)
                {
                    // The XElement copy constructor deep-copies attributes and descendants, so the
                    // duplicate shares no XML with the source.
                    var node = new XElement(this.GetXElement());
                    if (node != null)
                        item = CreateAndAddToList(host, node, sMVSecuritys, true, reference, positionReference);
                }
            }
            return item;
        }

        public SMVSecurity(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SMVSecurity reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? (SclElement)reference : referenceNoTyped, positionReference)
        {
            // The typed reference takes precedence over referenceNoTyped in the base call; a given
            // parent gets this item as a child before OnCreated runs.
            if (parent != null)
                GetParent().AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static SMVSecurity CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sMVSecuritys = null,
            bool createXElement = false, SMVSecurity reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SMVSecurity item = null;
            // elementMng is used only when there is no parent; with neither a parent nor a
            // manager, nothing is created and null is returned.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sAD = null;
                var lAD = new List<SclAttributeDefinition>();
                if (lAD != null)
                {
                    // A null from any Create call skips construction and the method returns null.
                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_desc);
                    if (sAD != null)
                    {
                        lAD.Add(sAD);
                        sAD = SclAttributeDefinition.Create(SclDef.SCL_A_name);
                        if (sAD != null)
                        {
                            lAD.Add(sAD);
                            sAD = SclAttributeDefinition.Create(SclDef.SCL_A_serialNumber);
                            if (sAD != null)
                            {
                                lAD.Add(sAD);
                                sAD = SclAttributeDefinition.Create(SclDef.SCL_A_xferNumber);
                                if (sAD != null)
                                {
                                    lAD.Add(sAD);

                                    item = new SMVSecurity(mng, parent, node, lAD, createXElement, reference, positionReference, referenceNoTyped);

                                    if (item != null)
                                    {
                                        if (sMVSecuritys != null)
                                        {
                                            // Without a reference, After appends and Before puts
                                            // the item at index 0; with a null list no placement
                                            // happens at all.
                                            if (reference != null)
                                            {
                                                // Example: list [A, B, C] with reference B at index
                                                // 1. After inserts at 2, giving [A, B, X, C]; Before
                                                // inserts at 1, giving [A, X, B, C]. A reference
                                                // missing from the list leaves the item constructed
                                                // but out of the list.
                                                var index = sMVSecuritys.IndexOf(reference);
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclPosition.After)
                                                        index++;
                                                    sMVSecuritys.Insert(index, item);
                                                }
                                            }
                                            else
                                            if (positionReference == SclPosition.After)
                                                sMVSecuritys.Add(item);
                                            else
                                              if (positionReference == SclPosition.Before)
                                                sMVSecuritys.Insert(0, item);
                                        }
                                        // The child collections are loaded after placement, and
                                        // also when no list was passed, so every created item gets
                                        // its child fields set.
                                        item.Texts = Text.LoadAndCreateList(node, item);
                                        item.Privates = Private.LoadAndCreateList(node, item);
                                        item.Subjects = Subject.LoadAndCreateList(node, item);
                                        item.IssuerNames = IssuerName.LoadAndCreateList(node, item);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return item;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sMVSecuritys = null;
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace with the SMVSecurity name are read.
                var x = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SMVSecurity);
                sMVSecuritys = new List<SclElement>();
                // The empty list is declared on parentItem before it is filled, so the parent
                // holds the same instance that receives each item; a null parentElement returns
                // null and declares nothing.
                parentItem.DeclareElement(SclDef.SCL_E_SMVSecurity, sMVSecuritys, false, false);
                if (sMVSecuritys != null)
                {
                    foreach (var node in x)
                        CreateAndAddToList(parentItem, node, sMVSecuritys);
                }
            }
            return sMVSecuritys;
        }
    }
}
