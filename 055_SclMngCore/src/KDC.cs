/*
 * Represents a KDC element of the SCL XML tree as an SclElement with two declared attributes,
 * apName and iedName, and exposes its parent as an IED. LoadAndCreateList declares a list on the
 * parent item and fills it from matching XML children through CreateAndAddToList.
 * CreateAndAddToList builds the attribute definitions, constructs the object and positions it in
 * the list. Duplicate copies the XML and sends it through the same factory.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class KDC : SclElement
    {
        /// <summary>
        /// Returns the concatenated descendant text of the element.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Text writes go via SclOperation.EChange with the change-set value and number.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// Reads and writes go through GetAttribute and SetAttribute. Null is passed on unchanged.
        /// </summary>
        public string SclAapName { get => GetAttribute(SclDef.SCL_A_apName); set => SetAttribute(SclDef.SCL_A_apName, value?.ToString()); }
        public string SclAiedName { get => GetAttribute(SclDef.SCL_A_iedName); set => SetAttribute(SclDef.SCL_A_iedName, value?.ToString()); }

        /// <summary>
        /// The as cast yields null when there is no parent or the parent is not an IED.
        /// </summary>
        public IED GetIED() => GetParent() as IED;

        #region Constructors

        public KDC Duplicate(SclElement sclElement = null, KDC reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            KDC newElement = null;

            // When sclElement is given, both the target list and the copy's parent come from it.
            // Otherwise the current parent is used, and null is returned if there is none.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> kDCs = parentElement.GetList(SclDef.SCL_E_KDC);
                if (kDCs != null)
                {
                    // The XElement copy constructor deep-copies the subtree, so edits to the copy
                    // leave the source XML untouched.
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // createXElement is true. Reference at index 3 with Before puts the copy
                        // at index 3, shifting the reference to index 4.
                        newElement = CreateAndAddToList(parentElement, xed, kDCs,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public KDC(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, KDC reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // AddChild is invoked on GetParent() after the base constructor, guarded by the parent
            // argument. OnCreated is then called.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        public static KDC CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> kDCs = null, bool createXElement = false, KDC reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            KDC eleM = null;

            // Prefers parent's manager and falls back to elementMng only when parent is null. With
            // no manager, null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    // A fresh definition list is built on each call. A null from either Create
                    // call skips construction and returns null.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_apName, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);
                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_iedName, true);
                        if (attr != null)
                        {
                            iLN_prefixs.Add(attr);

                            eleM = new KDC(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                            if (eleM != null && kDCs != null)
                            {
                                // A reference missing from kDCs means the new KDC is returned but
                                // is not placed in the list.
                                if (reference != null)
                                {
                                    int pos = kDCs.IndexOf(reference);
                                    if (pos != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            pos++;
                                        }
                                        kDCs.Insert(pos, eleM);
                                    }
                                }
                                else
                                {
                                    // With no reference, After appends and Before inserts at the
                                    // front. Other position values add nothing.
                                    if (positionReference == SclPosition.After)
                                    {
                                        kDCs.Add(eleM);
                                    }
                                    else if (positionReference == SclPosition.Before)
                                    {
                                        kDCs.Insert(0, eleM);
                                    }

                                }
                            }
                        }
                    }
                }
            }

            return eleM;
        }

        /// <summary>
        /// Returns null and declares nothing for a null parentElement. Otherwise parentItem must be
        /// non-null. Only direct children in the SCL namespace are matched.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> kDCs = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_KDC);
                kDCs = new List<SclElement>();

                // Uses the two-argument DeclareElement, as IEDName does. The empty list is
                // declared first, so it exists even with no matching children.
                parentItem.DeclareElement(SclDef.SCL_E_KDC, kDCs);

                foreach (var node in xelementSubs)
                {
                    // Each child is appended under the default After, so the list keeps document
                    // order.
                    CreateAndAddToList(parentItem, node, kDCs);
                }
            }

            return kDCs;
        }

        #endregion
    }
}
