/*
 * Wraps a DynAssociation element of an SCL document and exposes its text and its optional max
 * attribute as strings. CreateAndAddToList builds the attribute definition list, constructs the
 * wrapper and places it in the sibling list. LoadAndCreateList applies it to every matching child
 * when a parent is loaded, and Duplicate applies it to a deep copy.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    public class DynAssociation : SclElement
    {
        // --- Properties ---
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        /// <summary>
        /// Reads and writes the max attribute as a raw string; no numeric parsing or range check
        /// happens here.
        /// </summary>
        public string SclAmax
        {
            get { return GetAttribute((SclDef.SCL_A_max)); }
            set { SetAttribute(SclDef.SCL_A_max, value); }
        }
        // --- Get parent Services if exists else return null ---
        public Services GetServices() { return GetParent() as Services; }
        // --- Duplicate ---
        public DynAssociation Duplicate(SclElement sclElement = null, DynAssociation reference = null, SclPosition positionReference = SclPosition.After)
        {
            DynAssociation newDynAssociation = null;
            // Without an explicit target, the copy is placed beside this element under the same
            // parent; if no list is found through GetList, null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_DynAssociation);
                if (sclElements != null)
                {
                    // Deep copy of the element and its subtree, so edits to the duplicate do not
                    // reach the original.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newDynAssociation = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newDynAssociation;
        }
        public DynAssociation(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , DynAssociation reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement
            , reference != null ? reference : referenceNoTyped, positionReference)
        {
            // --- Add children ---
            if (parent != null)
                GetParent().AddChild(this, 0);
            // --- End ---
            OnCreated(sclMng, parent, xelement);
        }
        public static DynAssociation CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> dynAssociations = null
            , bool createXElement = false
            , DynAssociation reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            DynAssociation createContainer = null;
            // --- Check that manager is ok ---
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                // --- Create list of attributes used by constructor ---
                SclAttributeDefinition sclAttribute = null;
                var attDefs = new List<SclAttributeDefinition>();
                if (attDefs != null)
                {
                    // ---Optional SCL attributes creation ---
                    sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);
                    if (sclAttribute != null)
                    {
                        attDefs.Add(sclAttribute);
                        // --- End create ---
                        createContainer = new DynAssociation(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                        // -- Add element to list ---
                        if (createContainer != null)
                            if (dynAssociations != null)
                                if (reference != null)
                                {
                                    // Example: list [A, B, C] with reference B at index 1; After
                                    // inserts at 2, giving [A, B, new, C], and any other position
                                    // inserts at 1, giving [A, new, B, C]. An absent reference
                                    // leaves the list unchanged, though the element is still
                                    // returned.
                                    var index = dynAssociations.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After) index++;
                                        dynAssociations.Insert(index, createContainer);
                                    }
                                }
                                else if (positionReference == SclPosition.After) dynAssociations.Add(createContainer);
                                else if (positionReference == SclPosition.Before) dynAssociations.Insert(0, createContainer);
                        // --- End add element to list ---
                    }
                }
            }
            return createContainer;
        }
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sclItems = null;
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace with this local name match; elements
                // in other namespaces are skipped.
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DynAssociation);

                sclItems = new List<SclElement>();
                // The list is declared on the parent before any element is created, so it is
                // registered even when no child matches; parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_DynAssociation, sclItems, false, true);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
