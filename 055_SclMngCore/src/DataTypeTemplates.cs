/*
 * Models the DataTypeTemplates section of an SCL document, which holds four child collections of
 * LNodeType, DOType, DAType and EnumType wrappers. CreateAndAddToList constructs the section and
 * places it in the parent's list, and only then fills the four collections from the same XML node
 * through each child type's LoadAndCreateList. The Add methods delegate to the child factories
 * with this section as parent and createXElement true. The Remove methods drop a child from its
 * typed list and then pass it to RemoveChild, while the Get methods return read-only snapshot
 * copies.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    using System.Collections.ObjectModel;
    public class DataTypeTemplates : SclElement
    {
        // --- Container ---
        List<SclElement> LNodeTypes;
        List<SclElement> DOTypes;
        List<SclElement> DATypes;
        List<SclElement> EnumTypes;
        // --- Container methods ---
        // --- LNodeType
        public LNodeType AddLNodeType(XElement node, LNodeType reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return LNodeType.CreateAndAddToList(this, node, LNodeTypes, true, reference, positionReference, null, referenceNoTyped); }
        /// <summary>
        /// Removes the child from the in-memory list first and then returns whatever RemoveChild
        /// yields; an item that is not in the list leaves the list unchanged, and RemoveChild is
        /// still called.
        /// </summary>
        public XElement RemoveLNodeType(LNodeType lNodeType)
        { LNodeTypes.Remove(lNodeType); var element = GetParent(); return RemoveChild(lNodeType); }
        // --- DOType
        public DOType AddDOType(XElement node, DOType reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return DOType.CreateAndAddToList(this, node, DOTypes, true, reference, positionReference, null, referenceNoTyped); }
        public XElement RemoveDOType(DOType dOType)
        { DOTypes.Remove(dOType); var element = GetParent(); return RemoveChild(dOType); }
        // --- DAType
        public DAType AddDAType(XElement node, DAType reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return DAType.CreateAndAddToList(this, node, DATypes, true, reference, positionReference, null, referenceNoTyped); }
        public XElement RemoveDAType(DAType dAType)
        { DATypes.Remove(dAType); var element = GetParent(); return RemoveChild(dAType); }
        // --- EnumType
        public EnumType AddEnumType(XElement node, EnumType reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return EnumType.CreateAndAddToList(this, node, EnumTypes, true, reference, positionReference, null, referenceNoTyped); }
        public XElement RemoveEnumType(EnumType enumType)
        { EnumTypes.Remove(enumType); var element = GetParent(); return RemoveChild(enumType); }
        // --- Container get ---
        // --- LNodeType
        public ReadOnlyCollection<LNodeType> GetLNodeTypes()
        {
            // Builds a fresh list on each call and wraps it read-only, so callers can neither
            // change the internal collection nor see later additions; any entry that is not an
            // LNodeType becomes null through the as-cast.
            var lNodeTypes = new List<LNodeType>(); foreach (var lNodeType in LNodeTypes) lNodeTypes.Add(lNodeType as LNodeType);
            return lNodeTypes.AsReadOnly();
        }
        // --- DOType
        public ReadOnlyCollection<DOType> GetDOTypes()
        {
            var dOTypes = new List<DOType>(); foreach (var dOType in DOTypes) dOTypes.Add(dOType as DOType);
            return dOTypes.AsReadOnly();
        }
        // --- DAType
        public ReadOnlyCollection<DAType> GetDATypes()
        {
            var dATypes = new List<DAType>(); foreach (var dAType in DATypes) dATypes.Add(dAType as DAType);
            return dATypes.AsReadOnly();
        }
        // --- EnumType
        public ReadOnlyCollection<EnumType> GetEnumTypes()
        {
            var enumTypes = new List<EnumType>(); foreach (var enumType in EnumTypes) enumTypes.Add(enumType as EnumType);
            return enumTypes.AsReadOnly();
        }
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        /// <summary>
        /// Null when there is no parent or the parent is not an SCL root.
        /// </summary>
        public SCL GetSCL() { return GetParent() as SCL; }
        // --- Duplicate ---
        public DataTypeTemplates Duplicate(SclElement sclElement = null, DataTypeTemplates reference = null, SclPosition positionReference = SclPosition.After)
        {
            DataTypeTemplates newDataTypeTemplates = null;
            // Without an explicit target, the copy goes beside this section; the target must
            // return a DataTypeTemplates list from GetList, otherwise null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_DataTypeTemplates);
                if (sclElements != null)
                {
                    // Deep copy of the subtree, so the nested type definitions are reloaded into
                    // new wrappers by CreateAndAddToList rather than shared with the original.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newDataTypeTemplates = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newDataTypeTemplates;
        }
        public DataTypeTemplates(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , DataTypeTemplates reference = null, SclPosition positionReference = SclPosition.After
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
        public static DataTypeTemplates CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> dataTypeTemplatess = null
            , bool createXElement = false
            , DataTypeTemplates reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            DataTypeTemplates createContainer = null;
            // --- Check that manager is ok ---
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                // --- Create list of attributes used by constructor ---
                var attDefs = new List<SclAttributeDefinition>();
                if (attDefs != null)
                {
                    // --- End create ---
                    createContainer = new DataTypeTemplates(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                    // -- Add element to list ---
                    if (createContainer != null)
                    {
                        if (dataTypeTemplatess != null)
                        {
                            if (reference != null)
                            {
                                // Example: list [A, B, C] with reference B at index 1; After
                                // inserts at 2, giving [A, B, new, C], and any other position
                                // inserts at 1. An absent reference leaves the list unchanged, yet
                                // the section is still built and returned.
                                var index = dataTypeTemplatess.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After) index++;
                                    dataTypeTemplatess.Insert(index, createContainer);
                                }
                            }
                            else if (positionReference == SclPosition.After) dataTypeTemplatess.Add(createContainer);
                            else if (positionReference == SclPosition.Before) dataTypeTemplatess.Insert(0, createContainer);
                        }
                        // --- End add element to list ---
                        createContainer.LNodeTypes = LNodeType.LoadAndCreateList(node, createContainer);
                        createContainer.DOTypes = DOType.LoadAndCreateList(node, createContainer);
                        createContainer.DATypes = DAType.LoadAndCreateList(node, createContainer);
                        createContainer.EnumTypes = EnumType.LoadAndCreateList(node, createContainer);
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
                // in other namespaces are ignored.
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DataTypeTemplates);

                sclItems = new List<SclElement>();
                // The list is declared on the parent before any section is created, so it is
                // registered and empty even when no child matches.
                parentItem.DeclareElement(SclDef.SCL_E_DataTypeTemplates, sclItems, false, true);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
