/*
 * Wraps a DynDataSet element of an SCL document and exposes its text and its optional max and
 * maxAttributes attributes as strings. CreateAndAddToList assembles both attribute definitions,
 * constructs the wrapper and positions it in the sibling list. LoadAndCreateList runs that factory
 * for each matching child of a loaded parent, and Duplicate runs it on a deep copy placed next to
 * a reference or at either end of the list.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    public class DynDataSet : SclElement
    {
        // --- Properties ---
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        public string SclAmax
        {
            get { return GetAttribute((SclDef.SCL_A_max)); }
            set { SetAttribute(SclDef.SCL_A_max, value); }
        }
        /// <summary>
        /// Independent of SclAmax; both are plain attribute strings, and no relation between them
        /// is enforced.
        /// </summary>
        public string SclAmaxAttributes
        {
            get { return GetAttribute((SclDef.SCL_A_maxAttributes)); }
            set { SetAttribute(SclDef.SCL_A_maxAttributes, value); }
        }
        // --- Get parent Services if exists else return null ---
        public Services GetServices() { return GetParent() as Services; }
        // --- Duplicate ---
        public DynDataSet Duplicate(SclElement sclElement = null, DynDataSet reference = null, SclPosition positionReference = SclPosition.After)
        {
            DynDataSet newDynDataSet = null;
            // Without an explicit target, the copy is placed beside this element under the same
            // parent; if GetList yields no list, null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_DynDataSet);
                if (sclElements != null)
                {
                    // Deep copy of the element and its subtree, so edits to the duplicate do not
                    // reach the original.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newDynDataSet = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newDynDataSet;
        }
        public DynDataSet(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , DynDataSet reference = null, SclPosition positionReference = SclPosition.After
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
        public static DynDataSet CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> dynDataSets = null
            , bool createXElement = false
            , DynDataSet reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            DynDataSet createContainer = null;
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
                        // The sclAttribute variable is reused, and definitions are added in the
                        // order max, then maxAttributes; a null from either Create call stops
                        // construction, so the method returns null.
                        sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_maxAttributes, true);
                        if (sclAttribute != null)
                        {
                            attDefs.Add(sclAttribute);
                            // --- End create ---
                            createContainer = new DynDataSet(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                            // -- Add element to list ---
                            if (createContainer != null)
                                if (dynDataSets != null)
                                    if (reference != null)
                                    {
                                        // Example: list [A, B, C] with reference B at index 1;
                                        // After inserts at 2, giving [A, B, new, C], and any other
                                        // position inserts at 1. If the reference is absent, the
                                        // list is unchanged but the element is still returned.
                                        var index = dynDataSets.IndexOf(reference);
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After) index++;
                                            dynDataSets.Insert(index, createContainer);
                                        }
                                    }
                                    else if (positionReference == SclPosition.After) dynDataSets.Add(createContainer);
                                    else if (positionReference == SclPosition.Before) dynDataSets.Insert(0, createContainer);
                            // --- End add element to list ---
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
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DynDataSet);

                sclItems = new List<SclElement>();
                // The list is declared before any element is created, so it is registered even
                // when empty; parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_DynDataSet, sclItems, false, true);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
