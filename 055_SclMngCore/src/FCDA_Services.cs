/*
 * Wraps one FCDA element of the SCL XML tree as an SclElement and exposes its text and eight
 * attributes as strings through the base GetAttribute and SetAttribute helpers. LoadAndCreateList
 * reads each direct FCDA child of a parent XML element and builds one wrapper per node through
 * CreateAndAddToList. CreateAndAddToList assembles the attribute definitions, runs the constructor
 * and places the wrapper in the owner's declared FCDA list. Duplicate deep-copies this element's
 * XML and sends the copy down the same path. Registration with the parent (AddChild in the
 * constructor) and ordering in the list are two separate steps.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class FCDA : SclElement
    {
        /// <summary>
        /// Returns XElement.Value, the joined text of this element and all its descendants, not any
        /// attribute.
        /// </summary>
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Writes the text through SclOperation.EChange, passing this element's current change-set
        /// value and number, instead of assigning Element.Value directly.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// Each Scl-prefixed property reads or writes the attribute named by the matching SclDef
        /// constant; this class passes the string to and from GetAttribute and SetAttribute without
        /// converting it.
        /// </summary>
        public string SclAdaName
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_daName));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_daName, value);
            }
        }

        public string SclAdoName
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_doName));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_doName, value);
            }
        }

        public string SclAfc
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_fc));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_fc, value);
            }
        }

        public string SclAix
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_ix));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ix, value);
            }
        }

        public string SclAldInst
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_ldInst));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ldInst, value);
            }
        }

        public string SclAlnClass
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_lnClass));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnClass, value);
            }
        }

        public string SclAlnInst
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_lnInst));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnInst, value);
            }
        }

        public string SclAprefix
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_prefix));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_prefix, value);
            }
        }

        /// <summary>
        /// Returns the parent only when it is a DataSet; the as cast yields null for any other
        /// parent type or when there is no parent.
        /// </summary>
        public DataSet GetDataSet()
        {
            return (GetParent() as DataSet);
        }

        public FCDA Duplicate(SclElement sclElement=null, FCDA reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            FCDA FCDANew = null;

            // The target owner defaults to this element's own parent, so a call with no arguments
            // makes a sibling copy.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                // If GetList returns null for the owner, no copy is made and Duplicate returns
                // null.
                List<SclElement> FCDAs = sclElementForChilds.GetList(SclDef.SCL_E_FCDA);

                // The XElement copy constructor makes a deep copy with no parent, so later edits
                // to the copy leave the source's attributes and children untouched.
                if (FCDAs != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        // The copy's XML parent is the list's owner; createXElement is true so the
                        // copied node gets placed in the XML.
                        FCDANew = CreateAndAddToList(sclElementForChilds, nodeCopy, FCDAs, true, reference, positionReference);
                    }
                }
            }

            return FCDANew;
        }

        /// <summary>
        /// When both references are given, the typed one wins; the base constructor receives only
        /// one of them, together with positionReference.
        /// </summary>
        public FCDA(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, FCDA reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            // The element registers with its parent's children only when a parent is supplied; a
            // wrapper built from elementMng alone stays unattached.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            // Runs after the base constructor and AddChild, as the last step of construction.
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static FCDA CreateAndAddToList(SclElement parent, XElement node, List<SclElement> fCDAs = null, bool createXElement = false, FCDA reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            FCDA fCDANew = null;

            // The manager comes from the parent when there is one, otherwise from elementMng; with
            // neither, nothing is built and null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    // Definitions are added in a fixed order (daName, doName, fc, ix, ldInst,
                    // lnClass, lnInst, prefix), each created with the flag true; if any Create
                    // returns null, the chain stops and no FCDA is constructed.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_daName, true);
                    if (attr != null)
                    {
                        attrsList.Add(attr);

                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_doName, true);
                        if (attr != null)
                        {
                            attrsList.Add(attr);

                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_fc, true);
                            if (attr != null)
                            {
                                attrsList.Add(attr);

                                attr = SclAttributeDefinition.Create(SclDef.SCL_A_ix, true);
                                if (attr != null)
                                {
                                    attrsList.Add(attr);

                                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true);
                                    if (attr != null)
                                    {
                                        attrsList.Add(attr);

                                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true);
                                        if (attr != null)
                                        {
                                            attrsList.Add(attr);

                                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_lnInst, true);
                                            if (attr != null)
                                            {
                                                attrsList.Add(attr);

                                                attr = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true);
                                                if (attr != null)
                                                {
                                                    attrsList.Add(attr);

                                                    // AddChild has already run inside the constructor at
                                                    // this point, so the code below only positions the
                                                    // wrapper inside fCDAs.
                                                    fCDANew = new FCDA(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                                                    if ((fCDANew != null) && (fCDAs != null))
                                                    {
                                                        // The new element goes next to the reference. For a
                                                        // list [A, B, C] with reference B at index 1, After
                                                        // inserts at 2 and gives [A, B, new, C], while
                                                        // Before inserts at 1 and gives [A, new, B, C]. A
                                                        // reference that is not in the list leaves the list
                                                        // unchanged.
                                                        if (reference != null)
                                                        {
                                                            int index = fCDAs.IndexOf(reference);

                                                            if (index != -1)
                                                            {
                                                                if (positionReference == SclElement.SclPosition.After)
                                                                {
                                                                    index++;
                                                                }

                                                                fCDAs.Insert(index, fCDANew);
                                                            }
                                                        }
                                                        else
                                                        {
                                                            // Without a typed reference, placement ignores
                                                            // referenceNoTyped: After appends, Before puts the
                                                            // element first, and any other position value adds
                                                            // nothing to the list.
                                                            if (positionReference == SclElement.SclPosition.After)
                                                            {
                                                                fCDAs.Add(fCDANew);
                                                            }
                                                            else if (positionReference == SclElement.SclPosition.Before)
                                                            {
                                                                fCDAs.Insert(0, fCDANew);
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
                }
            }

            // The returned wrapper exists even when it was not put into fCDAs, for example when
            // fCDAs is null or the reference was missing from it.
            return fCDANew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> fCDAs = null;

            if (parentElement != null)
            {
                // Elements returns only direct children with the namespaced FCDA name, so nested
                // FCDA nodes are not picked up. The query is lazy and runs in the foreach below.
                var xElements = from fCDA in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_FCDA) select fCDA;

                // With a null parentElement nothing is declared and null is returned. Otherwise
                // the list is declared even if no child matches.
                fCDAs = new List<SclElement>();

                // The list is declared before it is filled, so the registered list is the same
                // object CreateAndAddToList fills. parentItem must be non-null here. FCDA passes
                // false for both flags.
                parentItem.DeclareElement(SclDef.SCL_E_FCDA, fCDAs, false, false);

                foreach (var fCDA in xElements)
                {
                    // There is no reference and the position defaults to After, so wrappers are
                    // appended in document order. createXElement stays false because each node
                    // already sits under parentElement.
                    CreateAndAddToList(parentItem, fCDA, fCDAs);
                }
            }

            return fCDAs;
        }


    }
}
