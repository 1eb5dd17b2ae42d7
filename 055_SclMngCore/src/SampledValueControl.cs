/*
 * Wraps one SampledValueControl element of an SCL XML tree. Its ten attributes are exposed as
 * string properties, and its Text, Private, IEDName, SmvOpts and Protocol children are held as
 * typed lists. Instances are built by the static CreateAndAddToList. It registers the attribute
 * definitions and runs the constructor, which attaches the object to its parent. It then inserts
 * the object into the caller's list at the requested position, and only after that loads the five
 * child lists from the XML node. LoadAndCreateList runs that factory once for each matching child
 * of a parent node, and Duplicate runs it on a deep copy of this element's XML.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SampledValueControl : SclElement
    {
        /// <summary>
        /// Child wrappers loaded from the XML node by CreateAndAddToList. Each list stays null
        /// until that factory assigns it, and the Add, Remove and Get methods below dereference the
        /// lists, so those methods rely on instances made through the factory.
        /// </summary>
        private List<SclElement> Texts = null;
        private List<SclElement> Privates = null;
        private List<SclElement> IEDNames = null;
        /// <summary>
        /// SmvOpts children; GetSmvOpts returns an entry only while this list holds exactly one.
        /// </summary>
        private List<SclElement> SmvOptss = null;
        private List<SclElement> Protocols = null;

        /// <summary>
        /// Returns the concatenated text content of the underlying XML element, as XElement.Value
        /// does, so text inside nested child elements is included too.
        /// </summary>
        public String GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// The new text goes through SclOperation.EChange together with the current change-set
        /// value and number, instead of being assigned to the XElement directly.
        /// </summary>
        public void SetValue(String s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Each attribute property reads and writes one attribute, keyed by an SclDef constant, as
        /// a plain string with no parsing or range check. The same ten names are registered as
        /// attribute definitions in CreateAndAddToList.
        /// </summary>
        public String SclAconfRev
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_confRev);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_confRev, value);
            }
        }

        public String SclAdatSet
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_datSet);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_datSet, value);
            }
        }

        public String SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
            }
        }

        public String SclAmulticast
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_multicast);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_multicast, value);
            }
        }

        public String SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_name, value);
            }
        }

        public String SclAnofASDU
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_nofASDU);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_nofASDU, value);
            }
        }

        public String SclAsecurityEnable
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_securityEnable);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_securityEnable, value);
            }
        }

        public String SclAsmpMod
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_smpMod);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_smpMod, value);
            }
        }

        public String SclAsmpRate
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_smpRate);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_smpRate, value);
            }
        }

        public String SclAsmvID
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_smvID);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_smvID, value);
            }
        }

        /// <summary>
        /// The as cast gives null when the parent is not an LN0, and also when there is no parent.
        /// </summary>
        public LN0 GetLN0()
        {
            return GetParent() as LN0;
        }

        /// <summary>
        /// Builds a Text wrapper for the node with createXElement set to true and places it in
        /// Texts next to reference, After by default, or by position alone when reference is null.
        /// The other Add methods follow the same pattern for their own lists.
        /// </summary>
        public Text AddText(System.Xml.Linq.XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Drops the wrapper from Texts before detaching it with RemoveChild, and returns the
        /// XElement that RemoveChild yields. List.Remove just returns false when the wrapper is not
        /// in Texts.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            GetParent();
            return RemoveChild(text);
        }

        public Private AddPrivate(System.Xml.Linq.XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private privateVal)
        {
            Privates.Remove(privateVal);
            GetParent();
            return RemoveChild(privateVal);
        }

        public IEDName AddIEDName(System.Xml.Linq.XElement node, IEDName reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return IEDName.CreateAndAddToList(this, node, IEDNames, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveIEDName(IEDName iEDName)
        {
            IEDNames.Remove(iEDName);
            GetParent();
            return RemoveChild(iEDName);
        }

        public SmvOpts AddSmvOpts(System.Xml.Linq.XElement node, SmvOpts reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return SmvOpts.CreateAndAddToList(this, node, SmvOptss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSmvOpts(SmvOpts smvOpts)
        {
            SmvOptss.Remove(smvOpts);
            GetParent();
            return RemoveChild(smvOpts);
        }

        public Protocol AddProtocol(System.Xml.Linq.XElement node, Protocol reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Protocol.CreateAndAddToList(this, node, Protocols, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveProtocol(Protocol protocol)
        {
            Protocols.Remove(protocol);
            GetParent();
            return RemoveChild(protocol);
        }

        /// <summary>
        /// Returns the Text only when Texts holds exactly one entry. With zero entries, or with
        /// two, the result is null rather than the first entry.
        /// </summary>
        public Text GetText()
        {
            Text ret = null;
            if (Texts.Count == 1)
                ret = Texts.First() as Text;
            return ret;
        }

        /// <summary>
        /// Copies the entries into a fresh list and wraps that list read-only, so the caller gets a
        /// snapshot that later Add or Remove calls do not change. An entry that is not a Private
        /// would show up as null because of the as cast.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> ret = new List<Private>();
            foreach (SclElement element in Privates)
            {
                ret.Add(element as Private);
            }
            return ret.AsReadOnly();
        }

        /// <summary>
        /// Same snapshot approach as GetPrivates, applied to the IEDName children.
        /// </summary>
        public ReadOnlyCollection<IEDName> GetIEDNames()
        {
            List<IEDName> ret = new List<IEDName>();
            foreach (SclElement element in IEDNames)
            {
                ret.Add(element as IEDName);
            }
            return ret.AsReadOnly();
        }

        /// <summary>
        /// Like GetText, this yields a value only when exactly one SmvOpts child is loaded.
        /// </summary>
        public SmvOpts GetSmvOpts()
        {
            SmvOpts ret = null;
            if (SmvOptss.Count == 1)
                ret = SmvOptss.First() as SmvOpts;
            return ret;
        }

        /// <summary>
        /// Same single-entry rule, applied to Protocol.
        /// </summary>
        public Protocol GetProtocol()
        {
            Protocol ret = null;
            if (Protocols.Count == 1)
                ret = Protocols.First() as Protocol;
            return ret;
        }

        /// <summary>
        /// Copies this element's XML with the XElement copy constructor, which copies the whole
        /// subtree, then builds a new wrapper from that copy. The copy therefore gets its own
        /// attribute definitions and freshly loaded child lists. The method returns null when there
        /// is no parent or when the parent has no list under the SampledValueControl element name.
        /// With reference null and the default After, the copy is appended to the end of that list.
        /// </summary>
        public SampledValueControl Duplicate(SclElement sclElement = null, SampledValueControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            SampledValueControl retValue = null;
            // A caller-supplied element chooses which list receives the copy, and the copy is
            // created under it.
            SclElement parent = sclElement==null?GetParent():sclElement;
            if (parent == null)
                return retValue;
            List<SclElement> sclElements = parent.GetList(SclDef.SCL_E_SampledValueControl);
            if (sclElements == null)
                return retValue;
            XElement node = new XElement(GetXElement());
            if (node != null)
            {
                retValue = CreateAndAddToList(parent, node, sclElements, true, reference, positionReference);
            }
            return retValue;
        }


        /// <summary>
        /// Hands reference to the base when it is given, otherwise referenceNoTyped, then registers
        /// itself with the parent through AddChild and calls OnCreated. Child lists are not loaded
        /// here, which is why CreateAndAddToList fills them after construction.
        /// </summary>
        public SampledValueControl(SclElementMng sclMng
            , SclElement parent
            , XElement xelement
            , List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , SampledValueControl reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null) :
               base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Shared factory for loading, Add and Duplicate. The manager comes from the parent, or
        /// from elementMng only when parent is null; with neither, the result is null and nothing
        /// is created.
        /// </summary>
        public static SampledValueControl CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node
            , List<SclElement> sampledValueControls = null
            , bool createXElement = false
            , SampledValueControl reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            SampledValueControl newElement = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return newElement;
            SclAttributeDefinition sclAttribute = null;
            List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();
            if (sclAttributeDefinition == null)
                return newElement;
            
            // The ten attributes are registered in turn. If any SclAttributeDefinition.Create
            // returns null, the method returns null before any object is constructed.
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_confRev, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_multicast, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_nofASDU, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_securityEnable, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_smpMod, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_smpRate, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_smvID, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            // The constructor attaches the wrapper to its parent; the caller's list is updated
            // separately below.
            newElement = new SampledValueControl(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);
            if (newElement != null)
            {
                if (sampledValueControls != null)
                {
                    // With a reference, the new element lands next to it. For the list [A, B, C]
                    // with reference B at index 1, After inserts at 2, giving [A, B, new, C], and
                    // Before inserts at 1, giving [A, new, B, C]. A reference not found in the
                    // list leaves the list unchanged, although the element is still created and
                    // returned.
                    if (reference != null)
                    {
                        int refIndex = sampledValueControls.IndexOf(reference);
                        if (refIndex != -1)
                        {
                            if (positionReference == SclPosition.After)
                                refIndex++;
                            sampledValueControls.Insert(refIndex, newElement);
                        }
                    }
                    else
                    {
                        // Without a reference, After appends and Before puts the element first;
                        // any other position value adds nothing to the list.
                        if (positionReference == SclElement.SclPosition.After)
                            sampledValueControls.Add(newElement);
                        else if (positionReference == SclElement.SclPosition.Before)
                            sampledValueControls.Insert(0, newElement);
                    }
                }
                // Children are loaded from the node only after the element has its place in the
                // list, and each loader receives newElement as the parent item.
                newElement.Texts = Text.LoadAndCreateList(node, newElement);
                newElement.Privates = Private.LoadAndCreateList(node, newElement);
                newElement.IEDNames = IEDName.LoadAndCreateList(node, newElement);
                newElement.SmvOptss = SmvOpts.LoadAndCreateList(node, newElement);
                newElement.Protocols = Protocol.LoadAndCreateList(node, newElement);
            }
            return newElement;
        }

        /// <summary>
        /// Returns null for a null parent node. Otherwise it returns a list, possibly empty, with
        /// one wrapper for each direct SampledValueControl child in the SCL namespace, in document
        /// order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> newElements = null;
            if (parentElement == null)
                return newElements ;
            IEnumerable<XElement> xNodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SampledValueControl);

            newElements = new List<SclElement>();
            // The list is declared on the parent item before it is filled, so the declared
            // instance is the same one that receives every loaded entry.
            parentItem.DeclareElement(SclDef.SCL_E_SampledValueControl, newElements, false, false);
            
            foreach (XElement xNode in xNodes)
            {
                // The return value is ignored here; each wrapper reaches newElements through the
                // list argument and is appended because no reference is given.
                SampledValueControl.CreateAndAddToList(parentItem, xNode, newElements);
            }
            return newElements;
        }
    }
}
