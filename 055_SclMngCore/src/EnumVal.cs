/*
 * Wraps one EnumVal entry of an EnumType and exposes its text and its desc, ord and value
 * attributes as strings. CreateAndAddToList assembles the three optional attribute definitions,
 * constructs the wrapper and positions it in the sibling list. LoadAndCreateList applies that
 * factory to each matching child of an EnumType node, and Duplicate applies it to a deep copy
 * placed next to a reference entry or at either end.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    public class EnumVal : SclElement
    {
        // --- Properties ---
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        public string SclAdesc
        {
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }
        /// <summary>
        /// ord is kept as text; no numeric parsing, and no ordering of sibling EnumVals by it,
        /// happens here.
        /// </summary>
        public string SclAord
        {
            get { return GetAttribute(SclDef.SCL_A_ord); }
            set { SetAttribute(SclDef.SCL_A_ord, value); }
        }
        /// <summary>
        /// Distinct from GetValue: this reads the value attribute, while GetValue returns the
        /// element's text content.
        /// </summary>
        public string SclAvalue
        {
            get { return GetAttribute(SclDef.SCL_A_value); }
            set { SetAttribute(SclDef.SCL_A_value, value); }
        }
        // --- Get parent EnumType if exists else return null ---
        public EnumType GetEnumType() { return GetParent() as EnumType; }
        // --- Duplicate ---
        public EnumVal Duplicate(SclElement sclElement = null, EnumVal reference = null, SclPosition positionReference = SclPosition.After)
        {
            EnumVal newEnumVal = null;
            // Without an explicit target, the copy is placed beside this entry under the same
            // parent; if GetList yields no list, null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_EnumVal);
                if (sclElements != null)
                {
                    // Deep copy of the element and its subtree, so edits to the duplicate do not
                    // reach the original.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newEnumVal = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newEnumVal;
        }
        public EnumVal(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , EnumVal reference = null, SclPosition positionReference = SclPosition.After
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
        public static EnumVal CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> enumVals = null
            , bool createXElement = false
            , EnumVal reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            EnumVal createContainer = null;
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
                    sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sclAttribute != null)
                    {
                        attDefs.Add(sclAttribute);
                        // Definitions are chained in the order desc, ord, value; if any Create
                        // call returns null, no EnumVal is constructed and null is returned.
                        sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_ord, true);
                        if (sclAttribute != null)
                        {
                            attDefs.Add(sclAttribute);
                            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                            if (sclAttribute != null)
                            {
                                attDefs.Add(sclAttribute);
                                // --- End create ---
                                createContainer = new EnumVal(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                                // -- Add element to list ---
                                if (createContainer != null)
                                    if (enumVals != null)
                                        if (reference != null)
                                        {
                                            // Example: list [A, B, C] with reference B at index 1;
                                            // After inserts at 2, giving [A, B, new, C], and any
                                            // other position inserts at 1, giving [A, new, B, C].
                                            // An absent reference leaves the list unchanged,
                                            // though the entry is still returned.
                                            var index = enumVals.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclPosition.After) index++;
                                                enumVals.Insert(index, createContainer);
                                            }
                                        }
                                        else if (positionReference == SclPosition.After) enumVals.Add(createContainer);
                                        else if (positionReference == SclPosition.Before) enumVals.Insert(0, createContainer);
                                // --- End add element to list ---
                            }
                        }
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
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_EnumVal);

                sclItems = new List<SclElement>();
                // The list is declared on the parent before any entry is created, so it is
                // registered even when empty; parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_EnumVal, sclItems, false, false);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
