/*
 * Represents an IssuerName element of the SCL XML tree as an SclElement with two declared
 * attributes, commonName and idHierarchy. LoadAndCreateList declares a list on the parent item and
 * fills it from matching children through CreateAndAddToList. CreateAndAddToList builds the two
 * attribute definitions, constructs the object and places it in the list. Duplicate deep-copies
 * the XML and reuses that factory to put the copy beside a reference.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class IssuerName : SclElement
    {
        /// <summary>
        /// XElement.Value concatenates all descendant text, so nested elements contribute their
        /// text too.
        /// </summary>
        public string GetValue() => GetXElement().Value;
        /// <summary>
        /// Changes are routed through SclOperation.EChange with the change-set value and number,
        /// not written to the XElement here.
        /// </summary>
        public void SetValue(string s) => SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);

        /// <summary>
        /// Both properties map to attributes through GetAttribute and SetAttribute. Assigning null
        /// hands null to SetAttribute.
        /// </summary>
        public string SclAcommonName { get => GetAttribute(SclDef.SCL_A_commonName); set => SetAttribute(SclDef.SCL_A_commonName, value?.ToString()); }
        public string SclAidHierarchy { get => GetAttribute(SclDef.SCL_A_idHierarchy); set => SetAttribute(SclDef.SCL_A_idHierarchy, value?.ToString()); }

        #region Constructors

        /// <summary>
        /// Returns null when there is no parent or no IssuerName list under it. The copy
        /// constructor makes an independent deep copy of the XML, which the factory receives with
        /// createXElement set to true.
        /// </summary>
        public IssuerName Duplicate(SclElement sclElement = null, IssuerName reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            IssuerName newElement = null;

            // sclElement selects the target list, and the copy is attached under it.
            SclElement parentElement = sclElement ?? GetParent();
            if (parentElement != null)
            {
                List<SclElement> issuerNames = parentElement.GetList(SclDef.SCL_E_IssuerName);
                if (issuerNames != null)
                {
                    System.Xml.Linq.XElement xed = new System.Xml.Linq.XElement(GetXElement());
                    if (xed != null)
                    {
                        // For example, with reference at index 0 and After, the copy is inserted
                        // at index 1.
                        newElement = CreateAndAddToList(parentElement, xed, issuerNames,
                            true, reference, positionReference);
                    }
                }
            }

            return newElement;
        }

        public IssuerName(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, IssuerName reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The parent argument is tested, yet AddChild runs on GetParent() after base
            // construction. OnCreated comes after that.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        public static IssuerName CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> issuerNames = null, bool createXElement = false, IssuerName reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            IssuerName eleM = null;

            // parent's manager wins. elementMng is used only when parent is null, and with no
            // manager the method returns null without building anything.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> iLN_prefixs = new List<SclAttributeDefinition>();
                if (iLN_prefixs != null)
                {
                    // Both definitions must be created in turn. A null from either Create call
                    // stops before construction, and null is returned.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_commonName, true);
                    if (attr != null)
                    {
                        iLN_prefixs.Add(attr);
                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_idHierarchy, true);
                        if (attr != null)
                        {
                            iLN_prefixs.Add(attr);

                            eleM = new IssuerName(sclMng, parent, node, iLN_prefixs, createXElement, reference, positionReference, referenceNoTyped);
                            if (eleM != null && issuerNames != null)
                            {
                                // If reference is absent from issuerNames, the object is still
                                // built and returned, but is not inserted.
                                if (reference != null)
                                {
                                    int pos = issuerNames.IndexOf(reference);
                                    if (pos != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            pos++;
                                        }
                                        issuerNames.Insert(pos, eleM);
                                    }
                                }
                                else
                                {
                                    // With no reference, After appends and Before inserts at index
                                    // 0. Other position values add nothing.
                                    if (positionReference == SclPosition.After)
                                    {
                                        issuerNames.Add(eleM);
                                    }
                                    else if (positionReference == SclPosition.Before)
                                    {
                                        issuerNames.Insert(0, eleM);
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
        /// A null parentElement returns null without declaring a list. Otherwise parentItem must be
        /// non-null, and only direct SCL-namespace children are used.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> issuerNames = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelementSubs = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_IssuerName);
                issuerNames = new List<SclElement>();

                // Declared with the extra arguments false and true before any child is loaded. It
                // is declared even when there are no matching children.
                parentItem.DeclareElement(SclDef.SCL_E_IssuerName, issuerNames, false, true);

                foreach (var node in xelementSubs)
                {
                    // No reference is given, so default After appends each element and document
                    // order is kept.
                    CreateAndAddToList(parentItem, node, issuerNames);
                }
            }

            return issuerNames;
        }

        #endregion
    }
}
