/*
 * Wraps a ConfLogControl XML element as an SclElement, with a single max attribute as a string
 * property. LoadAndCreateList reads the matching child elements of a parent XElement and wraps
 * each one into a list that it declares on the parent wrapper. CreateAndAddToList is the
 * construction path used by loading and by Duplicate: it resolves the manager, creates the one
 * attribute definition, constructs the object (which registers with its parent) and then positions
 * it in the list relative to an optional reference. Duplicate deep-copies the XML and hands the
 * copy to that same method with createXElement set to true.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class ConfLogControl : SclElement
    {
        /// <summary>
        /// XElement.Value concatenates all descendant text nodes; it is empty when the element has
        /// no text.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }
        /// <summary>
        /// Changes go through SclOperation.EChange together with the element's change-set value and
        /// number.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Kept as a string; no numeric parsing or range check happens here.
        /// </summary>
        public string SclAmax
        {
            get { return GetAttribute(SclDef.SCL_A_max); }
            set { SetAttribute(SclDef.SCL_A_max, value); }
        }
        /// <summary>
        /// Returns null when the parent is missing or is not a Services.
        /// </summary>
        public Services GetServices()
        {
            return GetParent() as Services;
        }
        /// <summary>
        /// Copies the XML into the ConfLogControl list of sclElement, or of the current parent,
        /// and parents the wrapper to the list's owner. Returns null when there is no parent or no
        /// declared list.
        /// </summary>
        public ConfLogControl Duplicate(SclElement sclElement = null, ConfLogControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            ConfLogControl newElement = null;
            var parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
            {
                var list = parent.GetList(SclDef.SCL_E_ConfLogControl);
                if (list != null)
                {
                    // The XElement copy constructor copies the attributes and subtree, so editing
                    // the duplicate leaves the original untouched.
                    var node = new XElement(GetXElement());
                    if (node != null)
                    {
                        newElement = CreateAndAddToList(parent, node, list, true, reference, positionReference);
                    }
                }
            }
            return newElement;
        }
        /// <summary>
        /// The base constructor receives the typed reference when given, otherwise
        /// referenceNoTyped. Registration with the parent through AddChild(this, 0) happens only
        /// for a non-null parent, and OnCreated runs afterwards.
        /// </summary>
        public ConfLogControl(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfLogControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }
        /// <summary>
        /// The manager comes from parent, or from elementMng when parent is null; with neither,
        /// null is returned and no object exists.
        /// </summary>
        public static ConfLogControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confLogControls = null, bool createXElement = false, ConfLogControl reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfLogControl newItem = null;
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttr = null;
                var attributes = new List<SclAttributeDefinition>();
                if (attributes != null)
                {
                    // If the max definition cannot be created, nothing is constructed and the
                    // method returns null.
                    sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);
                    if (sclAttr != null)
                    {
                        attributes.Add(sclAttr);
                        newItem = new ConfLogControl(sclMng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
                        if (newItem != null)
                        {
                            if (confLogControls != null)
                            {
                                if (reference != null)
                                {
                                    // Example: in [A, B, C] with reference A at index 0, After
                                    // inserts at 1, giving [A, new, B, C], while Before inserts at
                                    // 0. If the reference is not found, the item is a child of
                                    // parent but not in the list.
                                    var positionRef = confLogControls.IndexOf(reference);
                                    if (positionRef != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            positionRef++;
                                        }
                                        confLogControls.Insert(positionRef, newItem);
                                    }
                                }
                                else
                                {
                                    // With no reference, After appends and Before inserts at index
                                    // 0; any other SclPosition value leaves the list unchanged.
                                    if (positionReference == SclPosition.After)
                                    {
                                        confLogControls.Add(newItem);
                                    }
                                    else if (positionReference == SclPosition.Before)
                                    {
                                        confLogControls.Insert(0, newItem);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return newItem;
        }
        /// <summary>
        /// Returns null only when parentElement is null; a parent without matching children yields
        /// an empty list. parentItem is dereferenced and must be non-null.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> list = null;
            if (parentElement != null)
            {
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfLogControl);
                list = new List<SclElement>();
                // Declared under the same name Duplicate passes to GetList. Items are then
                // appended in document order because each load call uses After with no reference.
                parentItem.DeclareElement(SclDef.SCL_E_ConfLogControl, list, false, true);
                foreach (var node in nodes)
                {
                    CreateAndAddToList(parentItem, node, list, false, null, SclPosition.After, null, null);
                }
            }
            return list;
        }
    }
}
