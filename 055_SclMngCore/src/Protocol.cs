/*
 * Represents a Protocol element of the SCL XML tree as an SclElement with two declared attributes,
 * mustUnderstand and value, alongside its text content. LoadAndCreateList declares a list on the
 * parent item and fills it through CreateAndAddToList. CreateAndAddToList builds the attribute
 * definitions, constructs the object and places it in the list. Duplicate deep-copies the XML and
 * reuses the factory to insert the copy next to a reference.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class Protocol : SclElement
    {
        /// <summary>
        /// Gives the element's text, joined across all descendants. This is distinct from
        /// SclAvalue, which reads the value attribute.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Text changes go through SclOperation.EChange with the change-set value and number.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// Both properties use GetAttribute and SetAttribute. A null assignment is passed on as
        /// null.
        /// </summary>
        public string SclAmustUnderstand { get => GetAttribute(SclDef.SCL_A_mustUnderstand); set => SetAttribute(SclDef.SCL_A_mustUnderstand, value?.ToString()); }
        public string SclAvalue { get => GetAttribute(SclDef.SCL_A_value); set => SetAttribute(SclDef.SCL_A_value, value?.ToString()); }

        #region Constructors

        /// <summary>
        /// Returns null when there is no parent, or the parent gives no Protocol list. The copy
        /// constructor deep-copies the XML subtree, and the factory gets createXElement as true.
        /// </summary>
        public Protocol Duplicate(SclElement sclElement = null, Protocol reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            Protocol newElement = null;

            // sclElement chooses the list, and the copy is parented to it.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> protocols = parentElement.GetList(SclDef.SCL_E_Protocol);
                if (protocols != null)
                {
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // For example, reference at index 1 with After places the copy at index 2.
                        // With no reference, Before puts it at index 0.
                        newElement = CreateAndAddToList(parentElement, xed, protocols,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public Protocol(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, Protocol reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // AddChild is called on GetParent() after the base constructor, only when a parent was
            // passed. OnCreated runs afterwards.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        public static Protocol CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> protocols = null, bool createXElement = false, Protocol reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Protocol eleM = null;

            // Uses parent's manager if parent is set, otherwise elementMng. With neither, nothing
            // is created and null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    // The two definitions are created in order. If either Create returns null, the
                    // constructor is skipped.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_mustUnderstand, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);
                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                        if (attr != null)
                        {
                            iLN_prefixs.Add(attr);

                            eleM = new Protocol(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                            if (eleM != null && protocols != null)
                            {
                                // If reference is not found, the Protocol is still returned but
                                // the list stays as it was.
                                if (reference != null)
                                {
                                    int pos = protocols.IndexOf(reference);
                                    if (pos != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            pos++;
                                        }
                                        protocols.Insert(pos, eleM);
                                    }
                                }
                                else
                                {
                                    // Without a reference, After appends and Before inserts first.
                                    // Any other position leaves protocols unchanged.
                                    if (positionReference == SclPosition.After)
                                    {
                                        protocols.Add(eleM);
                                    }
                                    else if (positionReference == SclPosition.Before)
                                    {
                                        protocols.Insert(0, eleM);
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
        /// A null parentElement returns null with nothing declared. Otherwise parentItem must be
        /// non-null, and only direct SCL-namespace children are read.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> protocols = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Protocol);
                protocols = new List<SclElement>();

                // The list is declared with false and true before loading, and stays declared even
                // if no children match.
                parentItem.DeclareElement(SclDef.SCL_E_Protocol, protocols, false, true);

                foreach (var node in xelementSubs)
                {
                    // Each element is appended, because no reference is passed and After is the
                    // default. The list therefore follows document order.
                    CreateAndAddToList(parentItem, node, protocols);
                }
            }

            return protocols;
        }

        #endregion
    }
}
