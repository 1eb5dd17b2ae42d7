/*
 * Represents an EnumType definition inside DataTypeTemplates, with desc and id attributes and
 * three child collections: Text, Private and EnumVal. CreateAndAddToList requires both attribute
 * definitions, builds the wrapper, inserts it into the sibling list and then loads the three
 * collections from the XML node. Add methods create children under this element, Remove methods
 * drop them from the typed list before RemoveChild, and Get methods return copies, except Text,
 * which is read as a single optional child.
 */
namespace SclMng.Core
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using System.Collections.ObjectModel;
    public class EnumType : SclElement
    {
        // --- Container ---
        List<SclElement> Texts;
        List<SclElement> Privates;
        List<SclElement> EnumVals;
        // --- Properties ---
        public string SclAdesc
        {
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }
        /// <summary>
        /// The id is a plain string attribute; uniqueness among sibling EnumTypes is not checked
        /// here.
        /// </summary>
        public string SclAid
        {
            get { return GetAttribute(SclDef.SCL_A_id); }
            set { SetAttribute(SclDef.SCL_A_id, value); }
        }
        // --- Container methods ---
        // --- Text
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped); }
        /// <summary>
        /// List.Remove on a missing item returns false without throwing, and RemoveChild is still
        /// called.
        /// </summary>
        public XElement RemoveText(Text text)
        { Texts.Remove(text); var element = GetParent(); return RemoveChild(text); }
        // --- Private
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped); }
        public XElement RemovePrivate(Private pPrivate)
        { Privates.Remove(pPrivate); var element = GetParent(); return RemoveChild(pPrivate); }
        // --- EnumVal
        public EnumVal AddEnumVal(XElement node, EnumVal reference = null, SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null)
        { return EnumVal.CreateAndAddToList(this, node, EnumVals, true, reference, positionReference, null, referenceNoTyped); }
        public XElement RemoveEnumVal(EnumVal enumVal)
        { EnumVals.Remove(enumVal); var element = GetParent(); return RemoveChild(enumVal); }
        // --- Container get ---
        // --- Text
        public Text GetText()
        {
            Text text = null;
            // Returns the Text only when exactly one is loaded; with none or with several, null
            // comes back, so callers cannot tell those two cases apart.
            if (Texts.Count == 1) text = Texts.First() as Text;
            return text;
        }
        // --- Private
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Fresh read-only copy on each call: callers cannot alter the internal list, and later
            // additions do not appear in it.
            var pPrivates = new List<Private>(); foreach (var pPrivat in Privates) pPrivates.Add(pPrivat as Private);
            return pPrivates.AsReadOnly();
        }
        // --- EnumVal
        public ReadOnlyCollection<EnumVal> GetEnumVals()
        {
            var enumVals = new List<EnumVal>(); foreach (var enumVal in EnumVals) enumVals.Add(enumVal as EnumVal);
            return enumVals.AsReadOnly();
        }
        public string GetValue() { return GetXElement().Value; }
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }
        /// <summary>
        /// Null when there is no parent or the parent is not a DataTypeTemplates section.
        /// </summary>
        public DataTypeTemplates GetDataTypeTemplates() { return GetParent() as DataTypeTemplates; }
        // --- Duplicate ---
        public EnumType Duplicate(SclElement sclElement = null, EnumType reference = null, SclPosition positionReference = SclPosition.After)
        {
            EnumType newEnumType = null;
            // Without an explicit target, the copy goes beside this element; if GetList yields no
            // list, null is returned.
            var sclElementForDuplicate = sclElement == null ? GetParent() : sclElement;
            if (sclElementForDuplicate != null)
            {
                var sclElements = sclElementForDuplicate.GetList(SclDef.SCL_E_EnumType);
                if (sclElements != null)
                {
                    // Deep copy, so the nested Text, Private and EnumVal children are reloaded
                    // into new wrappers rather than shared.
                    var node = new XElement(GetXElement());
                    if (node != null)
                        newEnumType = CreateAndAddToList(sclElementForDuplicate, node, sclElements
                            , true, reference, positionReference);
                }
            }
            return newEnumType;
        }
        public EnumType(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , EnumType reference = null, SclPosition positionReference = SclPosition.After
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
        public static EnumType CreateAndAddToList(SclElement parent, XElement node
            , List<SclElement> enumTypes = null
            , bool createXElement = false
            , EnumType reference = null, SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            EnumType createContainer = null;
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
                        // Definitions are added as desc, then id; a null from either Create call
                        // skips construction, so the method returns null.
                        sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_id, true);
                        if (sclAttribute != null)
                        {
                            attDefs.Add(sclAttribute);
                            // --- End create ---
                            createContainer = new EnumType(sclMng, parent, node, attDefs, createXElement, reference, positionReference, referenceNoTyped);
                            // -- Add element to list ---
                            if (createContainer != null)
                            {
                                if (enumTypes != null)
                                {
                                    if (reference != null)
                                    {
                                        // Example: list [A, B, C] with reference B at index 1;
                                        // After inserts at 2, giving [A, B, new, C], and any other
                                        // position inserts at 1. An absent reference leaves the
                                        // list unchanged, though the element is still returned.
                                        var index = enumTypes.IndexOf(reference);
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After) index++;
                                            enumTypes.Insert(index, createContainer);
                                        }
                                    }
                                    else if (positionReference == SclPosition.After) enumTypes.Add(createContainer);
                                    else if (positionReference == SclPosition.Before) enumTypes.Insert(0, createContainer);
                                }
                                // --- End add element to list ---
                                createContainer.Texts = Text.LoadAndCreateList(node, createContainer);
                                createContainer.Privates = Private.LoadAndCreateList(node, createContainer);
                                createContainer.EnumVals = EnumVal.LoadAndCreateList(node, createContainer);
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
                // Only direct children in the SCL namespace with this local name match.
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_EnumType);

                sclItems = new List<SclElement>();
                // The list is declared before any element is created, so it is registered even
                // when no child matches; parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_EnumType, sclItems, false, false);
                foreach (var node in nodes)
                    CreateAndAddToList(parentItem, node, sclItems, false, null, SclPosition.After);
            }
            return sclItems;
        }
        // ====================================================================
    }
}
