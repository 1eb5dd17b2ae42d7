/*
 * Wraps a DataSetDirectory element of an SCL document as an SclElement node that offers text
 * access and copying. LoadAndCreateList builds one wrapper for each matching child of a parent XML
 * element and registers the resulting list on the parent item. Both loading and Duplicate go
 * through CreateAndAddToList, which resolves the manager, constructs the wrapper and places it in
 * the sibling list. The constructor hands the typed or untyped reference to the base, then
 * attaches itself to its parent before OnCreated runs.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    public class DataSetDirectory : SclElement
    {
        /// <summary>
        /// Returns XElement.Value, the concatenated text of the element and all its descendants,
        /// not any attribute.
        /// </summary>
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        /// <summary>
        /// Returns null when there is no parent or the parent is not a Services element, because
        /// the as-cast does not throw.
        /// </summary>
        public Services GetServices() { return GetParent() as Services; }
        // --- Duplicate ---
        public DataSetDirectory Duplicate(SclElement sclElement = null, DataSetDirectory reference = null, SclPosition positionReference = SclPosition.After)
        {
            DataSetDirectory newDataSetDirectory = null;
            // Without an explicit target, the copy is placed beside this element under the same
            // parent; with neither a target nor a parent, null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_DataSetDirectory);
                if (sclElements != null)
                {
                    // The XElement copy constructor clones the whole subtree, so the duplicate
                    // shares no nodes with the original; createXElement is passed as true for it.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newDataSetDirectory = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newDataSetDirectory;
        }
        public DataSetDirectory(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , DataSetDirectory reference = null, SclPosition positionReference = SclPosition.After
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
        public static DataSetDirectory CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> dataSetDirectorys = null
            , bool createXElement = false
            , DataSetDirectory reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            DataSetDirectory createContainer = null;
            // --- Check that manager is ok ---
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                // --- Create list of attributes used by constructor ---
                var attDefs = new List<SclAttributeDefinition>();
                if (attDefs != null)
                {
                    // --- End create ---
                    createContainer = new DataSetDirectory(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                    // -- Add element to list ---
                    if (createContainer != null)
                        if (dataSetDirectorys != null)
                            if (reference != null)
                            {
                                // Example: list [A, B, C] with reference B at index 1; After
                                // inserts at 2, giving [A, B, new, C], and any other position
                                // inserts at 1, giving [A, new, B, C]. If the reference is absent,
                                // the element is still constructed and returned but is not added
                                // to this list.
                                var index = dataSetDirectorys.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After) index++;
                                    dataSetDirectorys.Insert(index, createContainer);
                                }
                            }
                            else if (positionReference == SclPosition.After) dataSetDirectorys.Add(createContainer);
                            else if (positionReference == SclPosition.Before) dataSetDirectorys.Insert(0, createContainer);
                    // --- End add element to list ---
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
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DataSetDirectory);

                sclItems = new List<SclElement>();
                // The list is declared before any element is created, so it is registered even
                // when no child matches; parentItem must be non-null here.
                parentItem.DeclareElement(SclDef.SCL_E_DataSetDirectory, sclItems, false, true);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
