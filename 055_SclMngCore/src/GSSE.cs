/*
 * Represents a GSSE element of the SCL XML tree as an SclElement with one declared attribute, max,
 * and creates, loads and copies these objects. LoadAndCreateList registers an empty list on the
 * parent item, then fills it in document order through CreateAndAddToList. CreateAndAddToList
 * builds the attribute definitions, runs the constructor and places the result in the list.
 * Duplicate deep-copies this element's XML and passes it to the same factory, so the copy lands
 * beside a chosen reference.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class GSSE : SclElement
    {
        /// <summary>
        /// XElement.Value joins the text of all descendant text nodes, so any child markup is
        /// flattened into one string.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Writes go through SclOperation.EChange with this element's change-set value and number,
        /// not straight into the XElement.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// A null value reaches SetAttribute as null.
        /// </summary>
        public string SclAmax { get => GetAttribute(SclDef.SCL_A_max); set => SetAttribute(SclDef.SCL_A_max, value?.ToString()); }

        /// <summary>
        /// Gives null when there is no parent or the parent is not a Services element.
        /// </summary>
        public Services GetServices() => GetParent() as Services;

        #region Constructors

        /// <summary>
        /// Returns null when there is no parent or GetList gives no GSSE list for it. Otherwise the
        /// XElement copy constructor deep-copies this element's XML, and the factory receives
        /// createXElement as true.
        /// </summary>
        public GSSE Duplicate(SclElement sclElement = null, GSSE reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            GSSE newElement = null;

            // An explicit sclElement gives the target list, and the copy is attached to it.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> gSSEs = parentElement.GetList(SclDef.SCL_E_GSSE);
                if (gSSEs != null)
                {
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // With reference B at index 1 and After, the copy goes to index 2. With no
                        // reference, After appends and Before puts it first.
                        newElement = CreateAndAddToList(parentElement, xed, gSSEs,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public GSSE(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, GSSE reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // AddChild is called on GetParent() only after the base constructor has run, and
            // OnCreated runs last.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        public static GSSE CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> gSSEs = null, bool createXElement = false, GSSE reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GSSE eleM = null;

            // The manager is taken from parent, and from elementMng only when parent is null. If
            // neither gives one, nothing is built and null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);

                        eleM = new GSSE(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                        if (eleM != null && gSSEs != null)
                        {
                            // If reference is given but is not in the list, the element is still
                            // created and returned, but the list is left unchanged.
                            if (reference != null)
                            {
                                int pos = gSSEs.IndexOf(reference);
                                if (pos != -1)
                                {
                                    if (positionReference == SclPosition.After)
                                    {
                                        pos++;
                                    }
                                    gSSEs.Insert(pos, eleM);
                                }
                            }
                            else
                            {
                                // Without a reference, After appends and Before inserts at index
                                // 0. Any other position value leaves the list unchanged.
                                if (positionReference == SclPosition.After)
                                {
                                    gSSEs.Add(eleM);
                                }
                                else if (positionReference == SclPosition.Before)
                                {
                                    gSSEs.Insert(0, eleM);
                                }

                            }
                        }
                    }
                }
            }

            return eleM;
        }

        /// <summary>
        /// Returns null and declares nothing when parentElement is null. Otherwise parentItem must
        /// be non-null. Only direct children in the SCL namespace are taken, and an empty list is
        /// still declared when none match.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> gOOSEs = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GSSE);
                gOOSEs = new List<SclElement>();

                // The list is declared before it is filled, using the extra arguments false and
                // true. IEDName and KDC call the two-argument form instead.
                parentItem.DeclareElement(SclDef.SCL_E_GSSE, gOOSEs, false, true);

                foreach (var node in xelementSubs)
                {
                    // No reference is passed, so the default After appends each element and the
                    // list keeps document order.
                    CreateAndAddToList(parentItem, node, gOOSEs);
                }
            }

            return gOOSEs;
        }

        #endregion
    }
}
