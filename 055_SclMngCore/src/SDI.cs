/*
 * Wraps an SDI element of the SCL namespace in an object that keeps its Text, Private, nested SDI
 * and DAI children as four lists beside its XElement. Loading runs top-down. A parent calls
 * LoadAndCreateList on its XML, which registers the list under the SDI key and builds each child
 * through CreateAndAddToList. That method constructs the object, which joins its parent's
 * children, then places it in the list and loads its own child lists from the same XML, recursing
 * into nested SDIs. The Add and Remove methods keep those lists and the parent's child set in
 * step, and Duplicate reruns creation on a copy of the XML.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Collections.ObjectModel;
using NLog;

namespace SclMng.Core
{
    public class SDI : SclElement
    {
        /// <summary>
        /// These lists are assigned only by CreateAndAddToList after the constructor has returned,
        /// so they are still unset while the constructor and OnCreated run. Entries are stored as
        /// SclElement, and the typed getters below convert them with as.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> SDIs;
        private List<SclElement> DAIs;

        /// <summary>
        /// The body is empty, so constructing an SDI adds nothing beyond registering with its
        /// parent in the constructor.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }


        /// <summary>
        /// Builds a detached SDI element that carries only the name attribute; it becomes an SDI
        /// object only once it is passed to CreateAndAddToList.
        /// </summary>
        public static XElement Create(string name)
        {
            return new XElement(SclDef.ns_scl + SclDef.SCL_E_SDI,
                new XAttribute(SclDef.SCL_A_name, name));
        }

        /// <summary>
        /// Builds a new DAI element holding only the name and hands it to DAI.CreateAndAddToList,
        /// with this SDI as parent, the DAIs list as target and createXElement true.
        /// </summary>
        public DAI AddDAI(string name, DAI reference = null, SclPosition positionReference = SclPosition.After)
        {
            XElement xDesc = DAI.Create(name);
            return DAI.CreateAndAddToList(this, xDesc, DAIs, true, reference, positionReference);
        }

        /// <summary>
        /// Works like AddDAI but creates a nested SDI; for example, AddSDI("x") with no reference
        /// appends the new child at the end of SDIs.
        /// </summary>
        public SDI AddSDI(string name, SDI reference = null, SclPosition positionReference = SclPosition.After)
        {
            XElement xDesc = Create(name);
            return CreateAndAddToList(this, xDesc, SDIs, true, reference, positionReference);
        }

        /// <summary>
        /// XElement.Value concatenates the text of all descendants, so this returns text content
        /// and not any attribute.
        /// </summary>
        public string GetValue()
        {
            return this.GetXElement().Value;
        }


        /// <summary>
        /// The new text is routed through SclOperation.EChange, together with this element's
        /// change-set value and number, rather than being assigned to the element directly.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Each of the four properties reads and writes one XML attribute through GetAttribute and
        /// SetAttribute. Their names match the attribute definitions that CreateAndAddToList
        /// builds.
        /// </summary>
        public string SclAdesc
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_desc, value);
            }
        }
        public string SclAix
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_ix);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_ix, value);
            }
        }
        public string SclAname
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_name);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_name, value);
            }
        }
        public string SclAsAddr
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_sAddr);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_sAddr, value);
            }
        }

        /// <summary>
        /// Wraps an existing node instead of building one. When reference is null, referenceNoTyped
        /// is the element the constructor hands to the base class as the position anchor.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// The Text leaves the Texts list first and then this element's children. The XElement that
        /// RemoveChild returns is passed back to the caller.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            GetParent();
            return this.RemoveChild(text);
        }

        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            GetParent();
            return this.RemoveChild(@private);
        }

        public SDI AddSDI(XElement node, SDI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return CreateAndAddToList(this, node, SDIs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSDI(SDI sDI)
        {
            SDIs.Remove(sDI);
            GetParent();
            return this.RemoveChild(sDI);
        }

        public DAI AddDAI(XElement node, DAI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DAI.CreateAndAddToList(this, node, DAIs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDAI(DAI dAI)
        {
            DAIs.Remove(dAI);
            GetParent();
            return this.RemoveChild(dAI);
        }

        /// <summary>
        /// Returns the Text only when Texts holds exactly one entry; with none, or with two or
        /// more, the result is null.
        /// </summary>
        public Text GetText()
        {
            Text o = null;
            if (Texts.Count == 1)
            {
                o = Texts.First() as Text;
            }
            return o;
        }

        /// <summary>
        /// Builds a new read-only snapshot on every call, so later Add or Remove calls do not show
        /// up in a collection already returned. An entry that is not a Private becomes null.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> o = new List<Private>();
            foreach (SclElement sclElement in Privates)
            {
                o.Add(sclElement as Private);
            }
            return o.AsReadOnly();
        }

        public ReadOnlyCollection<SDI> GetSDIs()
        {
            List<SDI> o = new List<SDI>();
            foreach (SclElement sclElement in SDIs)
            {
                o.Add(sclElement as SDI);
            }
            return o.AsReadOnly();
        }

        public ReadOnlyCollection<DAI> GetDAIs()
        {
            List<DAI> o = new List<DAI>();
            foreach (SclElement sclElement in DAIs)
            {
                o.Add(sclElement as DAI);
            }
            return o.AsReadOnly();
        }

        /// <summary>
        /// The element is deep-copied with all its descendants. The copy is attached to the
        /// element that supplies the target list.
        /// </summary>
        public SDI Duplicate(SclElement sclElement = null, SDI reference = null, SclPosition positionReference = SclPosition.After)
        {
            SDI o = null;
            // sclElement picks which list receives the copy; when it is null, the list comes
            // from this element's parent.
            SclElement p = sclElement == null ? GetParent() : sclElement;
            // GetList finds a list that LoadAndCreateList registered with DeclareElement. If the
            // target has no SDI list, the method returns null and nothing is copied.
            if (p != null)
            {
                List<SclElement> se = p.GetList(SclDef.SCL_E_SDI);
                if (se != null)
                {
                    // Because CreateAndAddToList reloads every child list from this copy, the new
                    // SDI gets its own Text, Private, SDI and DAI objects rather than sharing the
                    // original's.
                    XElement xelement = new XElement(this.GetXElement());
                    if (xelement != null)
                    {
                        o = SDI.CreateAndAddToList(p, xelement, se, true, reference, positionReference, null, null);
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// The base class receives reference if it is set, otherwise referenceNoTyped, as the
        /// anchor for positionReference. The object then registers among its parent's children, and
        /// only after that is OnCreated called.
        /// </summary>
        public SDI(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SDI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when neither parent nor elementMng supplies a manager. Attribute
        /// definitions for desc, ix, name and sAddr are built fresh on each call and passed to the
        /// constructor.
        /// </summary>
        public static SDI CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sDIs = null,
            bool createXElement = false, SDI reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SDI o = null;
            SclElementMng sMng = parent != null ? parent.GetMng() : elementMng;

            if (sMng != null)
            {
                SclAttributeDefinition sad;
                List<SclAttributeDefinition> attrDefs = new List<SclAttributeDefinition>();
                if (attrDefs != null)
                {
                    sad = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sad != null)
                    {
                        attrDefs.Add(sad);
                        sad = SclAttributeDefinition.Create(SclDef.SCL_A_ix, true);
                        if (sad != null)
                        {
                            attrDefs.Add(sad);
                            sad = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
                            if (sad != null)
                            {
                                attrDefs.Add(sad);
                                sad = SclAttributeDefinition.Create(SclDef.SCL_A_sAddr, true);
                                if (sad != null)
                                {
                                    attrDefs.Add(sad);
                                    o = new SDI(sMng, parent, node, attrDefs, createXElement, reference, positionReference, referenceNoTyped);
                                    if (o != null)
                                    {
                                        if (sDIs != null)
                                        {
                                            // With reference at index i, After inserts at i+1 and
                                            // Before inserts at i. For [A, B, C] with reference B,
                                            // After gives [A, B, X, C] and Before gives [A, X, B,
                                            // C]. If the reference is not in the list, the new
                                            // object stays out of it, although it has already
                                            // joined the parent's children. Without a reference,
                                            // After appends and Before puts it first.
                                            if (reference != null)
                                            {
                                                int index = sDIs.IndexOf(reference);
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclElement.SclPosition.After)
                                                    {
                                                        index++;
                                                    }
                                                    sDIs.Insert(index, o);
                                                }
                                            }
                                            else if (positionReference == SclElement.SclPosition.After)
                                            {
                                                sDIs.Add(o);
                                            }
                                            else if (positionReference == SclElement.SclPosition.Before)
                                            {
                                                sDIs.Insert(0, o);
                                            }
                                        }
                                        // Child lists are read from the same node only after the
                                        // object sits in its list. The SDI.LoadAndCreateList call
                                        // recurses once for each level of nested SDI elements.
                                        o.Texts = Text.LoadAndCreateList(node, o);
                                        o.Privates = Private.LoadAndCreateList(node, o);
                                        o.SDIs = SDI.LoadAndCreateList(node, o);
                                        o.DAIs = DAI.LoadAndCreateList(node, o);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// Returns null when parentElement is null. Otherwise the list is declared on parentItem
        /// before it is filled, so GetList finds it even when empty. Each existing child is built
        /// with createXElement false and appended in document order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> o = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> pElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SDI);
                o = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_SDI, o);
                foreach (XElement pElement in pElements)
                {
                    CreateAndAddToList(parentItem, pElement, o, false);
                }
            }
            return o;
        }

    }
}
