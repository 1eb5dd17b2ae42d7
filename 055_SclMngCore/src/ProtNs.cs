/*
 * Wraps ProtNs elements of the SCL XML tree as SclElement objects, with string access to their
 * type and value attributes and their text. LoadAndCreateList finds ProtNs children of a parent
 * XElement, declares a new list on the parent wrapper and fills it through CreateAndAddToList.
 * CreateAndAddToList sets up the attribute definitions, runs the constructor, which attaches the
 * wrapper to its parent, and then places it in the list. Duplicate deep-copies the XML and sends
 * the copy down the same path with createXElement set to true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class ProtNs : SclElement
    {
        /// <summary>
        /// XElement.Value joins the text of all descendant text nodes, so text inside nested child
        /// elements is included too.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// The XML is not written here; the new text goes to SclOperation.EChange with the element
        /// and the results of GetSclChangeSetValue and GetSclChangeSetNo.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(this.Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public String SclAtype
        {
            get { return GetAttribute(SclDef.SCL_A_type); }
            set { SetAttribute(SclDef.SCL_A_type, value); }
        }
        public String SclAvalue
        {
            get { return GetAttribute(SclDef.SCL_A_value); }
            set { SetAttribute(SclDef.SCL_A_value, value); }
        }


        /// <summary>
        /// Returns null when neither sclElement nor this element's parent exists, or when that
        /// parent has no list under the ProtNs element name. The XElement copy constructor
        /// duplicates the attributes and descendants, so the source XML is not touched.
        /// </summary>
        public ProtNs Duplicate(SclElement sclElement = null, ProtNs reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            ProtNs result = null;
            SclElement parent = (sclElement == null) ? (GetParent()) : (sclElement);
            if (parent != null)
            {
                List<SclElement> list = parent.GetList(SclDef.SCL_E_ProtNs);
                if (list != null)
                {
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        // The new wrapper is parented to the owner of the list.
                        result = CreateAndAddToList(parent, element, list, true, reference, positionReference);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// The typed reference takes precedence over referenceNoTyped when both are set. AddChild
        /// runs on GetParent() only when a parent was passed, and only after the base constructor
        /// has run. OnCreated runs last in every case.
        /// </summary>
        public ProtNs(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ProtNs reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? (reference) : (referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }



        /// <summary>
        /// The manager comes from parent when there is one, otherwise from elementMng. With
        /// neither, nothing is built and the method returns null.
        /// </summary>
        public static ProtNs CreateAndAddToList(SclElement parent, XElement node, List<SclElement> protNss = null, bool createXElement = false, ProtNs reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ProtNs result = null;
            SclElementMng mng = (parent != null) ? (parent.GetMng()) : (elementMng);
            if (mng != null)
            {
                SclAttributeDefinition sAD0 = null;
                List<SclAttributeDefinition> attrs = new List<SclAttributeDefinition>();
                if (attrs != null)
                {
                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_type, true, null);
                    if (sAD0 != null)
                    {
                        attrs.Add(sAD0);
                        sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_value, true, null);
                        if (sAD0 != null)
                        {
                            attrs.Add(sAD0);
                            result = new ProtNs(mng, parent, node, attrs, createXElement, reference, positionReference, referenceNoTyped);
                            if (result != null && protNss != null)
                            {
                                // With a reference, for example list [A, B, C] with reference B
                                // and After, IndexOf gives 1 and the insert goes at 2, giving [A,
                                // B, X, C]. Any other position inserts at 1, giving [A, X, B, C].
                                // A reference that is not in the list leaves the list unchanged,
                                // although the wrapper has already been built and handed to
                                // AddChild.
                                if (reference != null)
                                {
                                    int index = protNss.IndexOf(reference);
                                    {
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After)
                                            {
                                                index += 1;
                                            }
                                            protNss.Insert(index, result);
                                        }
                                    }
                                }
                                else
                                {
                                    // Without a reference, After appends and Begin inserts at 0.
                                    // Any other position leaves the list unchanged.
                                    if (positionReference == SclPosition.After)
                                    {
                                        protNss.Add(result);
                                    }
                                    else if (positionReference == SclPosition.Begin)
                                    {
                                        protNss.Insert(0, result);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }


        /// <summary>
        /// Returns null only when parentElement is null; otherwise it returns a list, which is
        /// empty when no ProtNs children exist. parentItem must then be non-null. The list is
        /// declared before the loop, under the same name Duplicate passes to GetList, so it is
        /// declared even when it stays empty.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> list = null;
            if (parentElement != null)
            {
                var nodes = (from no in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ProtNs) select no);
                {
                    list = new List<SclElement>();
                    parentItem.DeclareElement(SclDef.SCL_E_ProtNs, list, false);
                    foreach (var node in nodes)
                    {
                        // No reference is passed, so each wrapper is appended and the list keeps
                        // document order.
                        SclElement childItem = CreateAndAddToList(parentItem, node, list);
                    }
                }
            }
            return list;
        }


    }
}
