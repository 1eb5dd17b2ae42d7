/*
 * Wraps one BDA element, with typed access to its eight attributes and typed lists of its Text,
 * Private and Val children. CreateAndAddToList builds the attribute definitions, constructs the
 * item, places it in the caller's list and then loads the child lists from the XML node;
 * LoadAndCreateList repeats this for every BDA under a parent. BuildExtension later uses bType and
 * type to link the BDA to a DAType or EnumType of the data type templates, and GetLinkedDAType and
 * GetLinkedEnumType read that link back.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using static SclMng.Core.SclAttributeDefinition;

namespace SclMng.Core
{
    /// <summary>
    /// SCL.BDA -> SclElement
    /// </summary>
    public class BDA : SclElement
    {
        // Children item
        private List<SclElement> Texts;
        /// <summary>
        /// Like Texts, these lists are filled by CreateAndAddToList only after the constructor and
        /// OnCreated have run.
        /// </summary>
        private List<SclElement> Privates;
        private List<SclElement> Vals;

        /// <summary>
        /// OnCreated
        /// </summary>
        /// <param name="sclMng"></param>
        /// <param name="parent"></param>
        /// <param name="xelement"></param>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        { 
        }

        /// <summary>
        /// BuildExtension
        /// </summary>
        public override void BuildExtension()
        {
            // Link to sclMng to template DaType or EnumType
            if (SclAbType == "Struct")
            {
                // Only a bType of exactly Struct or Enum, compared case-sensitively, leads to a
                // link; here the first DAType whose id equals this BDA's type is taken, so bType
                // Struct with type PosT links to the DAType with id PosT, and no match means no
                // link. Unlike AccessPoint.BuildExtension, nothing here catches exceptions.
                var dAType = SCL.GetDataTypeTemplates().GetDATypes().ToList().Find(id => id.SclAid == SclAtype);
                if (dAType != null)
                {
                    AddOrUpdateLinkAndReverse(dAType);
                }
            }
            else if (SclAbType == "Enum")
            {
                // Same lookup among the EnumTypes: bType Enum with type KindE links to the
                // EnumType with id KindE; any other bType skips linking, and base.BuildExtension
                // below still runs.
                var enumType1 = SCL.GetDataTypeTemplates().GetEnumTypes().ToList().Find(id => id.SclAid == SclAtype);
                if (enumType1 != null)
                {
                    AddOrUpdateLinkAndReverse(enumType1);
                }
            }

            // Extension build
            base.BuildExtension();
        }

        /// <summary>
        /// GetLinkedDAType
        /// </summary>
        /// <returns></returns>
        public DAType GetLinkedDAType()
        {
            // Reads the link stored under the DAType element name; the as cast gives null when no
            // such link exists or it holds another type.
            var sclElemLink = GetSclElemLink(SclDef.SCL_E_DAType);
            return sclElemLink as DAType;
        }

        /// <summary>
        /// GetLinkedEnumType
        /// </summary>
        /// <returns></returns>
        public EnumType GetLinkedEnumType()
        {
            // Same as GetLinkedDAType but keyed by the EnumType element name, so a Struct BDA
            // linked only to a DAType gets null here.
            var sclElemLink = GetSclElemLink(SclDef.SCL_E_EnumType);
            return sclElemLink as EnumType;
        }

        public string GetValue()
        {
            // XElement.Value joins the text of this element and of all its descendants.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        // Attribute SclAbType
        public string SclAbType
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_bType);
            }

            set { SetAttribute(SclDef.SCL_A_bType, value); }
        }

        // Attribute SclAcount
        public string SclAcount
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_count);
            }

            set { SetAttribute(SclDef.SCL_A_count, value); }
        }

        // Attribute SclAdesc
        public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }

            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }

        // Attribute SclAname
        public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }

            set { SetAttribute(SclDef.SCL_A_name, value); }
        }

        // Attribute SclAsAddr
        public string SclAsAddr
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_sAddr);
            }

            set { SetAttribute(SclDef.SCL_A_sAddr, value); }
        }

        // Attribute SclAtype
        public string SclAtype
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_type);
            }

            // Setting type only rewrites the attribute; the DAType or EnumType it names is looked
            // up only when BuildExtension runs.
            set { SetAttribute(SclDef.SCL_A_type, value); }
        }

        // Attribute SclAvalImport
        public string SclAvalImport
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valImport);
            }

            set { SetAttribute(SclDef.SCL_A_valImport, value); }
        }

        // Attribute SclAvalKind
        public string SclAvalKind
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valKind);
            }

            set { SetAttribute(SclDef.SCL_A_valKind, value); }
        }

        /// <summary>
        /// GetDAType
        /// </summary>
        /// <returns></returns>
        public DAType GetDAType()
        {
            // Null when there is no parent or the parent is not a DAType.
            return GetParent() as DAType;
        }

        // Child element Text
        public Text AddText(XElement node,
            Text reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            // Passing Texts records the new Text in the list GetText reads, and createXElement is
            // set to true for it.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // The item leaves the typed list before RemoveChild runs, and the XElement RemoveChild
            // returns is handed back; RemovePrivate and RemoveVal follow the same order.
            Texts.Remove(text);
            var parent = GetParent();
            return RemoveChild(text);
        }

        // Child element Private
        public Private AddPrivate(XElement node,
            Private reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private private1)
        {
            Privates.Remove(private1);
            var parent = GetParent();
            return RemoveChild(private1);
        }

        // Child element Val
        public Val AddVal(XElement node,
            Val reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return Val.CreateAndAddToList(this, node, Vals, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveVal(Val val)
        {
            Vals.Remove(val);
            var parent = GetParent();
            return RemoveChild(val);
        }

        // Get child element Text
        public Text GetText()
        {
            Text result = null;
            // Answers only when exactly one Text exists; zero or several give null.
            if (Texts.Count == 1)
            {
                result = Texts.First() as Text;
            }
            return result;
        }
        
        // Get child element Private
        public ReadOnlyCollection<Private> GetPrivates() {
            List<Private> lst = new List<Private>();
            foreach (var item in Privates)
            {
                lst.Add(item as Private);
            }
            return lst.AsReadOnly();
        }
        
        // Get child element Val
        public ReadOnlyCollection<Val> GetVals() {
            // A read-only snapshot of the Val list taken at call time; an entry that is not a Val
            // would appear as null through the as cast.
            List<Val> lst = new List<Val>();
            foreach (var item in Vals)
            {
                lst.Add(item as Val);
            }
            return lst.AsReadOnly();
        }
        
        /// <summary>
        /// Duplicate SCL.BDA
        /// </summary>
        /// <param name="sclElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <returns></returns>
        public BDA Duplicate(SclElement sclElement = null, BDA reference = null, SclPosition positionReference = SclPosition.After)
        {
            BDA bDACreated = null;
            // Without an explicit target the copy becomes a sibling under this BDA's parent; null
            // comes back when there is no parent or no BDA list.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var sclElemList = parent.GetList(SclDef.SCL_E_BDA);
                if (sclElemList != null)
                {
                    // The XElement copy constructor copies attributes and the whole subtree, so
                    // the duplicate has the same bType and type and its Text, Private and Val
                    // children are rebuilt from the copy.
                    var node1 = new XElement(GetXElement());
                    if (node1 != null)
                    {
                        bDACreated = CreateAndAddToList(parent, node1, sclElemList, true, reference, positionReference);
                    }
                }
            }

            return bDACreated;
        }

        /// <summary>
        /// BDA constructor, should only be called in SclElementMng.CreateAndAddSclElement
        /// </summary>
        /// <param name="sclMng"></param>
        /// <param name="parent"></param>
        /// <param name="xelement"></param>
        /// <param name="sclAttributeDefinition"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="referenceNoTyped"></param>
        public BDA(SclElementMng sclMng, SclElement parent, 
            XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, 
            BDA reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference ?? referenceNoTyped, positionReference)
        {
            // The base constructor received reference, or referenceNoTyped when reference is null;
            // the item is then passed to the parent's AddChild with 0, and OnCreated runs before
            // any child list is loaded.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// CreateAndAddToList
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="node"></param>
        /// <param name="bDAs"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="elementMng"></param>
        /// <param name="referenceNoTyped"></param>
        /// <returns></returns>
        public static BDA CreateAndAddToList(SclElement parent,
        XElement node,
        List<SclElement> bDAs = null,
        bool createXElement = false,
        BDA reference = null,
        SclPosition positionReference = SclPosition.After,
        SclElementMng elementMng = null,
        SclElement referenceNoTyped = null)
        {
            BDA item = null;
            // The manager comes from the parent when there is one, else from elementMng; with
            // neither, null is returned.
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attrDef = null;
                var attrDefLst = new List<SclAttributeDefinition>();
                if (attrDefLst != null) 
                {
                    // Eight definitions, one per attribute property, are built in order, and the
                    // constructor is reached only when every Create call returned non-null.
                    attrDef = Create(SclDef.SCL_A_bType, true, null);
                    if (attrDef != null)
                    {
                        attrDefLst.Add(attrDef);
                        attrDef = Create(SclDef.SCL_A_count, true, null);
                        if (attrDef != null)
                        {
                            attrDefLst.Add(attrDef);
                            attrDef = Create(SclDef.SCL_A_desc, true, null);
                            if (attrDef != null)
                            {
                                attrDefLst.Add(attrDef);
                                attrDef = Create(SclDef.SCL_A_name, true, null);
                                if (attrDef != null)
                                {
                                    attrDefLst.Add(attrDef);
                                    attrDef = Create(SclDef.SCL_A_sAddr, true, null);
                                    if (attrDef != null)
                                    {
                                        attrDefLst.Add(attrDef);
                                        attrDef = Create(SclDef.SCL_A_type, true, null);
                                        if (attrDef != null)
                                        {
                                            attrDefLst.Add(attrDef);
                                            attrDef = Create(SclDef.SCL_A_valImport, true, null);
                                            if (attrDef != null)
                                            {
                                                attrDefLst.Add(attrDef);
                                                attrDef = Create(SclDef.SCL_A_valKind, true, null);
                                                if (attrDef != null)
                                                {
                                                    attrDefLst.Add(attrDef);
                                                    item = new BDA(sclMng, parent, node,
                            attrDefLst, createXElement, reference, positionReference, referenceNoTyped);
                                                    if (item != null)
                                                    {
                                                        if (bDAs != null)
                                                        {
                                                            if (reference != null)
                                                            {
                                                                // For a list A, B, C with reference B, After gives
                                                                // index 1 + 1 = 2 and A, B, new, C, while Before
                                                                // gives A, new, B, C; a reference not found leaves
                                                                // the constructed BDA out of the list.
                                                                var index = bDAs.IndexOf(reference);
                                                                if (index != -1)
                                                                {
                                                                    // before(0), after(1)
                                                                    if (positionReference == SclPosition.After)
                                                                    {
                                                                        index++;
                                                                    }
                                                                    bDAs.Insert(index, item);
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // Without a reference, After appends and Before
                                                                // inserts at the front; any other position value
                                                                // leaves the item out of the list.
                                                                if (positionReference == SclPosition.After)
                                                                {
                                                                    bDAs.Add(item);
                                                                }
                                                                else if (positionReference == SclPosition.Before)
                                                                {
                                                                    bDAs.Insert(0, item);
                                                                }
                                                            }
                                                        }

                                                        // Child lists are loaded only after the item is
                                                        // placed, so each Text, Private and Val is created
                                                        // with the finished BDA as its parent.
                                                        item.Texts = Text.LoadAndCreateList(node, item);
                                                        item.Privates = Private.LoadAndCreateList(node, item);
                                                        item.Vals = Val.LoadAndCreateList(node, item);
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
            return item;
        }

        /// <summary>
        /// CreateBDAList
        /// </summary>
        /// <param name="parentElement"></param>
        /// <param name="parentItem"></param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(
            XElement parentElement,
            SclElement parentItem)
        {
            List<SclElement> bDAs = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_BDA);
                // Create or get list of (BDA)
                bDAs = new List<SclElement>();
                // Declared with both flags false, as AccessPoint does, and before the loop, so the
                // declared list is the one each BDA is added to in document order; a null
                // parentElement returns null instead.
                parentItem.DeclareElement(SclDef.SCL_E_BDA, bDAs, false, false);
                foreach (XElement node in nodes)
                {
                    CreateAndAddToList(parentItem, node, bDAs);
                }
            }
            return bDAs;
        }

    }
}
