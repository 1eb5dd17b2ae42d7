/*
 * Wraps a Val element of the SCL namespace. It has no child lists and exposes the sGroup and value
 * attributes next to its text content. Parents load Vals through LoadAndCreateList and
 * CreateAndAddToList, and the constructor joins each new object to its parent's children.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using NLog;

namespace SclMng.Core
{
    public class Val : SclElement
    {

        /// <summary>
        /// The body is empty, so construction only registers the object with its parent.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }


        /// <summary>
        /// Returns the parent only when it is a DAI; with any other parent, or none, it returns
        /// null.
        /// </summary>
        public DAI GetDAI()
        {
            DAI o = null;
            SclElement p = GetParent();
            if (p is DAI)
            {
                o = p as DAI;
            }
            return o;
        }

        /// <summary>
        /// Reads the element's text content, which is separate from the value attribute exposed by
        /// SclAvalue.
        /// </summary>
        public string GetValue()
        {
            return this.GetXElement().Value;
        }


        /// <summary>
        /// The text is changed through SclOperation.EChange with this element's change-set value
        /// and number.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Reads and writes the sGroup attribute; SclAvalue below does the same for value.
        /// </summary>
        public string SclAsGroup
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_sGroup);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_sGroup, value);
            }
        }
        public string SclAvalue
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_value);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_value, value);
            }
        }

        /// <summary>
        /// The copy is attached to the owner of the list, which sclElement may choose.
        /// </summary>
        public Val Duplicate(SclElement sclElement = null, Val reference = null, SclPosition positionReference = SclPosition.After)
        {
            Val o = null;
            // The target must hold a Val list declared through LoadAndCreateList, or null is
            // returned. The deep copy of the XML is then built as a new Val in that list.
            SclElement p = sclElement == null ? GetParent() : sclElement;
            if (p != null)
            {
                List<SclElement> se = p.GetList(SclDef.SCL_E_Val);
                if (se != null)
                {
                    XElement xelement = new XElement(this.GetXElement());
                    if (xelement != null)
                    {
                        o = Val.CreateAndAddToList(p, xelement, se, true, reference, positionReference, null, null);
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// The base class gets reference, or referenceNoTyped when reference is null, as the
        /// position anchor. Registration with the parent happens before OnCreated.
        /// </summary>
        public Val(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            Val reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when neither parent nor elementMng gives a manager. Only the sGroup and
        /// value definitions are built, and unlike the other element classes no child lists are
        /// loaded afterwards.
        /// </summary>
        public static Val CreateAndAddToList(SclElement parent, XElement node, List<SclElement> vals = null,
            bool createXElement = false, Val reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Val o = null;
            SclElementMng sMng = parent != null ? parent.GetMng() : elementMng;

            if (sMng != null)
            {
                List<SclAttributeDefinition> attrDefs = new List<SclAttributeDefinition>();
                if (attrDefs != null)
                {
                    SclAttributeDefinition sad = SclAttributeDefinition.Create(SclDef.SCL_A_sGroup, true);
                    if (sad != null)
                    {
                        attrDefs.Add(sad);
                        sad = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                        if (sad != null)
                        {
                            attrDefs.Add(sad);
                            o = new Val(sMng, parent, node, attrDefs, createXElement, reference, positionReference, referenceNoTyped);
                            // A null vals list still yields a Val that is a child of its parent
                            // but is listed nowhere. For [A, B] with reference B and After, X is
                            // inserted at index 2. An unknown reference leaves X out of the list.
                            if (o != null && vals != null)
                            {
                                if (reference != null)
                                {
                                    int index = vals.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclElement.SclPosition.After)
                                        {
                                            index++;
                                        }
                                        vals.Insert(index, o);
                                    }
                                }
                                else if (positionReference == SclElement.SclPosition.After)
                                {
                                    vals.Add(o);
                                }
                                else if (positionReference == SclElement.SclPosition.Before)
                                {
                                    vals.Insert(0, o);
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
        /// before it is filled, and each existing Val is appended with createXElement false, in
        /// document order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> o = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> pElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Val);
                o = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_Val, o);
                foreach (XElement pElement in pElements)
                {
                    CreateAndAddToList(parentItem, pElement, o, false);
                }
            }
            return o;
        }

    }
}
