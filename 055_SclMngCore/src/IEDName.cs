/*
 * Represents an IEDName element of the SCL XML tree as an SclElement with six declared attributes:
 * apRef, ldInst, lnClass, lnInst, prefix and value. LoadAndCreateList declares a list on the
 * parent item and fills it from the matching XML children through CreateAndAddToList.
 * CreateAndAddToList builds the six attribute definitions, constructs the object and positions it
 * in that list. Duplicate deep-copies the XML, then sends it through the same factory to place the
 * copy relative to a reference. The constructor links each new object to its parent, then calls
 * OnCreated.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class IEDName : SclElement
    {
        /// <summary>
        /// Returns the element's joined text content. This is separate from SclAvalue, which reads
        /// the value attribute.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Text changes go through SclOperation.EChange with the change-set value and number,
        /// rather than being assigned to the XElement.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// Each property reads or writes its named attribute through GetAttribute and SetAttribute.
        /// A null assignment is passed on as null.
        /// </summary>
        public string SclAapRef { get => GetAttribute(SclDef.SCL_A_apRef); set => SetAttribute(SclDef.SCL_A_apRef, value?.ToString()); }
        public string SclAldInst { get => GetAttribute(SclDef.SCL_A_ldInst); set => SetAttribute(SclDef.SCL_A_ldInst, value?.ToString()); }
        public string SclAlnClass { get => GetAttribute(SclDef.SCL_A_lnClass); set => SetAttribute(SclDef.SCL_A_lnClass, value?.ToString()); }
        public string SclAlnInst { get => GetAttribute(SclDef.SCL_A_lnInst); set => SetAttribute(SclDef.SCL_A_lnInst, value?.ToString()); }
        public string SclAprefix { get => GetAttribute(SclDef.SCL_A_prefix); set => SetAttribute(SclDef.SCL_A_prefix, value?.ToString()); }
        public string SclAvalue { get => GetAttribute(SclDef.SCL_A_value); set => SetAttribute(SclDef.SCL_A_value, value?.ToString()); }

        #region Constructors

        /// <summary>
        /// Gives null when there is no parent, or when the parent has no IEDName list. The XElement
        /// copy constructor copies the whole subtree, so the copy's attributes and text match the
        /// source at that moment.
        /// </summary>
        public IEDName Duplicate(SclElement sclElement = null, IEDName reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            IEDName newElement = null;

            // sclElement chooses which list receives the copy, and is the copy's parent.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> iEDNames = parentElement.GetList(SclDef.SCL_E_IEDName);
                if (iEDNames != null)
                {
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // createXElement is true here. For example, Before with reference at index
                        // 0 puts the copy at index 0, pushing the reference to index 1.
                        newElement = CreateAndAddToList(parentElement, xed, iEDNames,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public IEDName(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, IEDName reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The parent argument is checked, but AddChild is called on GetParent(), after the
            // base constructor has run. OnCreated follows.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Uses parent's manager when parent is set, and elementMng otherwise. With no manager at
        /// all, null is returned and no object exists. Each call builds a fresh definition list.
        /// </summary>
        public static IEDName CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> iEDNames = null, bool createXElement = false, IEDName reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            IEDName eleM = null;

            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    // The six definitions are added in a fixed order. If any Create call returns
                    // null, the steps after it are skipped, the constructor never runs, and null
                    // is returned.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_apRef, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);
                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true);
                        if (attr != null)
                        {
                            iLN_prefixs.Add(attr);
                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true);
                            if (attr != null)
                            {
                                iLN_prefixs.Add(attr);
                                attr = SclAttributeDefinition.Create(SclDef.SCL_A_lnInst, true);
                                if (attr != null)
                                {
                                    iLN_prefixs.Add(attr);
                                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true);
                                    if (attr != null)
                                    {
                                        iLN_prefixs.Add(attr);
                                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                                        if (attr != null)
                                        {
                                            iLN_prefixs.Add(attr);

                                            eleM = new IEDName(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                                            if (eleM != null && iEDNames != null)
                                            {
                                                // A reference that is not in iEDNames leaves the
                                                // list unchanged, though the new object is still
                                                // returned.
                                                if (reference != null)
                                                {
                                                    int pos = iEDNames.IndexOf(reference);
                                                    if (pos != -1)
                                                    {
                                                        // IndexOf gives the reference's slot. After shifts
                                                        // the slot by one, so reference at index 2 gives
                                                        // insertion at index 3, and Before inserts at index
                                                        // 2.
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            pos++;
                                                        }
                                                        iEDNames.Insert(pos, eleM);
                                                    }
                                                }
                                                else
                                                {
                                                    // With no reference, After appends, Before inserts
                                                    // at the front, and any other position value adds
                                                    // nothing to the list.
                                                    if (positionReference == SclPosition.After)
                                                    {
                                                        iEDNames.Add(eleM);
                                                    }
                                                    else if (positionReference == SclPosition.Before)
                                                    {
                                                        iEDNames.Insert(0, eleM);
                                                    }

                                                }
                                            }
                                        }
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
        /// A null parentElement gives null and no declaration. Otherwise parentItem must be
        /// non-null, and only direct children in the SCL namespace are read.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> iEDNames = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_IEDName);
                iEDNames = new List<SclElement>();

                // Uses the two-argument DeclareElement, unlike GSSE, IssuerName, Protocol and
                // RedProt. The list is declared even when no children match.
                parentItem.DeclareElement(SclDef.SCL_E_IEDName, iEDNames);

                foreach (var node in xelementSubs)
                {
                    // Each element is appended in turn under the default After, so the list
                    // follows document order.
                    CreateAndAddToList(parentItem, node, iEDNames);
                }
            }

            return iEDNames;
        }

        #endregion
    }
}
