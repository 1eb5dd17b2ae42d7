/*
 * Wraps an SDO element of the SCL namespace in an object that holds its Text and Private children
 * and exposes its count, desc, name and type attributes. A parent loads SDOs through
 * LoadAndCreateList, which declares the list on the parent and builds each element with
 * CreateAndAddToList. The constructor joins the parent's children, and then the two child lists
 * are read from the same XML. BuildExtension links each SDO to the DOType named by its type
 * attribute, so a DOType missing from the data type templates when it runs is not linked.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Collections.ObjectModel;
using NLog;

namespace SclMng.Core
{
    public class SDO : SclElement
    {
        /// <summary>
        /// Assigned by CreateAndAddToList after construction; an SDO keeps no list of children
        /// other than these two.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;

        /// <summary>
        /// The body is empty, so construction adds nothing beyond registering with the parent.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }


        /// <summary>
        /// Links to the first DOType whose id equals this SDO's type attribute. For type "X", the
        /// DOType with id "X" is linked in both directions; when none matches, no link is made. The
        /// base BuildExtension runs in either case, after the lookup.
        /// </summary>
        public override void BuildExtension()
        {
            DOType pDOType = this.SCL.GetDataTypeTemplates().GetDOTypes().ToList().Find(id => id.SclAid == this.SclAtype);
            if(pDOType != null)
            {
                AddOrUpdateLinkAndReverse(pDOType);
            }

            base.BuildExtension();
        }

        /// <summary>
        /// Follows the link that BuildExtension set. It returns null when there is no link or when
        /// the linked element is not a DOType.
        /// </summary>
        public DOType GetLinkedDOType()
        {
            return GetSclElemLink(SclDef.SCL_E_DOType) as DOType;
        }

        /// <summary>
        /// Returns the concatenated text content, not the type or any other attribute.
        /// </summary>
        public string GetValue()
        {
            return this.GetXElement().Value;
        }


        /// <summary>
        /// The text is changed through SclOperation.EChange with this element's change-set value
        /// and number, not by writing the element directly.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Each property maps one XML attribute through GetAttribute and SetAttribute, matching the
        /// four definitions built in CreateAndAddToList.
        /// </summary>
        public string SclAcount
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_count);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_count, value);
            }
        }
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
        public string SclAtype
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_type);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_type, value);
            }
        }

        /// <summary>
        /// Returns the parent when it is a DOType, that is, the DOType containing this SDO;
        /// otherwise it returns null. GetLinkedDOType instead follows the type attribute.
        /// </summary>
        public DOType GetDOType()
        {
            return GetParent() as DOType;
        }

        /// <summary>
        /// Wraps an existing node with createXElement true. When reference is null,
        /// referenceNoTyped becomes the position anchor.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Drops the Text from Texts and then from this element's children, returning the XElement
        /// given back by RemoveChild.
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

        /// <summary>
        /// Yields a Text only when exactly one exists; zero or several give null.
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
        /// Returns a new read-only snapshot on each call; any entry that is not a Private comes
        /// back as null.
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

        /// <summary>
        /// The copy is attached to the owner of the target list, which sclElement may choose.
        /// </summary>
        public SDO Duplicate(SclElement sclElement = null, SDO reference = null, SclPosition positionReference = SclPosition.After)
        {
            SDO o = null;
            // The target's SDO list must have been declared by LoadAndCreateList; otherwise
            // GetList yields nothing and the result is null.
            SclElement p = sclElement == null ? GetParent() : sclElement;
            if (p != null)
            {
                List<SclElement> se = p.GetList(SclDef.SCL_E_SDO);
                if (se != null)
                {
                    // The copy's Text and Private children are reloaded as new objects of their
                    // own when CreateAndAddToList reads this copied subtree.
                    XElement xelement = new XElement(this.GetXElement());
                    if (xelement != null)
                    {
                        o = SDO.CreateAndAddToList(p, xelement, se, true, reference, positionReference, null, null);
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// Passes reference, or referenceNoTyped when reference is null, to the base as the
        /// position anchor. It then joins the parent's children before OnCreated runs.
        /// </summary>
        public SDO(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SDO reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null without a manager from parent or elementMng. It builds definitions for
        /// count, desc, name and type on every call.
        /// </summary>
        public static SDO CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sDOs = null,
            bool createXElement = false, SDO reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SDO o = null;
            SclElementMng sMng = parent != null ? parent.GetMng() : elementMng;

            if (sMng != null)
            {
                SclAttributeDefinition sad;
                List<SclAttributeDefinition> attrDefs = new List<SclAttributeDefinition>();
                if (attrDefs != null)
                {
                    sad = SclAttributeDefinition.Create(SclDef.SCL_A_count, true);
                    if (sad != null)
                    {
                        attrDefs.Add(sad);
                        sad = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                        if (sad != null)
                        {
                            attrDefs.Add(sad);
                            sad = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
                            if (sad != null)
                            {
                                attrDefs.Add(sad);
                                sad = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                                if (sad != null)
                                {
                                    attrDefs.Add(sad);
                                    o = new SDO(sMng, parent, node, attrDefs, createXElement, reference, positionReference, referenceNoTyped);
                                    if (o != null)
                                    {
                                        if (sDOs != null)
                                        {
                                            // A found reference at index i gives index i+1 for
                                            // After and i for Before. For [A, B] with reference A,
                                            // After gives [A, X, B]. An unknown reference leaves
                                            // the object out of the list. With no reference, After
                                            // appends and Before inserts at the front.
                                            if (reference != null)
                                            {
                                                int index = sDOs.IndexOf(reference);
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclElement.SclPosition.After)
                                                    {
                                                        index++;
                                                    }
                                                    sDOs.Insert(index, o);
                                                }
                                            }
                                            else if (positionReference == SclElement.SclPosition.After)
                                            {
                                                sDOs.Add(o);
                                            }
                                            else if (positionReference == SclElement.SclPosition.Before)
                                            {
                                                sDOs.Insert(0, o);
                                            }
                                        }
                                        // Only Text and Private children are read from the node,
                                        // and only after list placement.
                                        o.Texts = Text.LoadAndCreateList(node, o);
                                        o.Privates = Private.LoadAndCreateList(node, o);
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
        /// Returns null for a null parentElement. Otherwise the list is declared on parentItem
        /// before it is filled, and each existing SDO is built with createXElement false, in
        /// document order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> o = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> pElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SDO);
                o = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_SDO, o);
                foreach (XElement pElement in pElements)
                {
                    CreateAndAddToList(parentItem, pElement, o, false);
                }
            }
            return o;
        }

    }
}
