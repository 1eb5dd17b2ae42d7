/*
 * Represents a RedProt element of the SCL XML tree as an SclElement with three declared
 * attributes, hsr, prp and rstp, and exposes its parent as Services. LoadAndCreateList declares a
 * list on the parent item, then turns each matching XML child into an object through
 * CreateAndAddToList. CreateAndAddToList builds the three attribute definitions, constructs the
 * object and positions it in the list. Duplicate deep-copies the XML and reuses the factory.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class RedProt : SclElement
    {
        /// <summary>
        /// XElement.Value flattens the text of every descendant into one string.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Text is changed through SclOperation.EChange with this element's change-set value and
        /// number, not assigned directly.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// The three properties map to attributes through GetAttribute and SetAttribute. A null
        /// assignment is handed on as null.
        /// </summary>
        public string SclAhsr { get => GetAttribute(SclDef.SCL_A_hsr); set => SetAttribute(SclDef.SCL_A_hsr, value?.ToString()); }
        public string SclAprp { get => GetAttribute(SclDef.SCL_A_prp); set => SetAttribute(SclDef.SCL_A_prp, value?.ToString()); }
        public string SclArstp { get => GetAttribute(SclDef.SCL_A_rstp); set => SetAttribute(SclDef.SCL_A_rstp, value?.ToString()); }

        /// <summary>
        /// Null when the parent is missing or is not a Services element.
        /// </summary>
        public Services GetServices() => GetParent() as Services;

        #region Constructors

        /// <summary>
        /// Gives null without a parent or when the parent has no RedProt list. The XElement copy
        /// constructor copies the full subtree, so the copy's XML is independent of the source.
        /// </summary>
        public RedProt Duplicate(SclElement sclElement = null, RedProt reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            RedProt newElement = null;

            // sclElement picks the list, and the copy is attached under it.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> redProts = parentElement.GetList(SclDef.SCL_E_RedProt);
                if (redProts != null)
                {
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // createXElement is true. With reference at index 0 and After, the copy
                        // goes to index 1. Without reference, After appends.
                        newElement = CreateAndAddToList(parentElement, xed, redProts,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public RedProt(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, RedProt reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Although parent is the tested argument, AddChild is called on GetParent() after the
            // base constructor. OnCreated is the final step.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        public static RedProt CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> redProts = null, bool createXElement = false, RedProt reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            RedProt eleM = null;

            // The manager is parent's when parent exists, and elementMng only otherwise. Without
            // one, the method returns null and builds nothing.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    // hsr, prp and rstp definitions are created in that order into a fresh list. A
                    // null from any Create call skips construction and returns null.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_hsr, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);
                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_prp, true);
                        if (attr != null)
                        {
                            iLN_prefixs.Add(attr);
                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_rstp, true);
                            if (attr != null)
                            {
                                iLN_prefixs.Add(attr);

                                eleM = new RedProt(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                                if (eleM != null && redProts != null)
                                {
                                    // If reference is not in redProts, the new RedProt is returned
                                    // but not inserted.
                                    if (reference != null)
                                    {
                                        int pos = redProts.IndexOf(reference);
                                        if (pos != -1)
                                        {
                                            // IndexOf finds the reference's slot, and After moves
                                            // past it. So a reference at index 2 yields insertion
                                            // at index 3, and Before inserts at index 2.
                                            if (positionReference == SclPosition.After)
                                            {
                                                pos++;
                                            }
                                            redProts.Insert(pos, eleM);
                                        }
                                    }
                                    else
                                    {
                                        // With no reference, After appends and Before inserts at
                                        // index 0. Any other position adds nothing.
                                        if (positionReference == SclPosition.After)
                                        {
                                            redProts.Add(eleM);
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            redProts.Insert(0, eleM);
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
        /// A null parentElement returns null and declares nothing. Otherwise parentItem must be
        /// non-null, and only direct children in the SCL namespace are considered.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> redProts = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_RedProt);
                redProts = new List<SclElement>();

                // Declared with the extra arguments false and true before filling. Zero matching
                // children still leave an empty list declared.
                parentItem.DeclareElement(SclDef.SCL_E_RedProt, redProts, false, true);

                foreach (var node in xelementSubs)
                {
                    // Default After with no reference appends each element, preserving document
                    // order.
                    CreateAndAddToList(parentItem, node, redProts);
                }
            }

            return redProts;
        }

        #endregion
    }
}
