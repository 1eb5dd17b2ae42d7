/*
 * Wraps an Authentication XML element as an SclElement, with its five attributes (certificate,
 * none, password, strong, weak) as string properties read and written through the base
 * GetAttribute/SetAttribute. The static LoadAndCreateList reads the matching child elements of a
 * parent XElement, wraps each one and collects them in a list it declares on the parent wrapper.
 * CreateAndAddToList is the one path that builds instances: it resolves the manager, registers the
 * attribute definitions, runs the constructor (which attaches the object to its parent) and then
 * places it in the list. Duplicate copies the XML and goes through that same path.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class Authentication : SclElement
    {
        /// <summary>
        /// XElement.Value joins the text of every descendant text node, so child elements' text is
        /// included; it is an empty string when there is none.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }
        /// <summary>
        /// The new text is written through SclOperation.EChange with this element's change-set
        /// value and number, not by assigning XElement.Value directly.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Each attribute property is keyed by an SclDef name; these five names are the ones
        /// registered as definitions in CreateAndAddToList.
        /// </summary>
        public string SclAcertificate
        {
            get { return GetAttribute(SclDef.SCL_A_certificate); }
            set { SetAttribute(SclDef.SCL_A_certificate, value); }
        }
        public string SclAnone
        {
            get { return GetAttribute(SclDef.SCL_A_none); }
            set { SetAttribute(SclDef.SCL_A_none, value); }
        }
        public string SclApassword
        {
            get { return GetAttribute(SclDef.SCL_A_password); }
            set { SetAttribute(SclDef.SCL_A_password, value); }
        }
        public string SclAstrong
        {
            get { return GetAttribute(SclDef.SCL_A_strong); }
            set { SetAttribute(SclDef.SCL_A_strong, value); }
        }
        public string SclAweak
        {
            get { return GetAttribute(SclDef.SCL_A_weak); }
            set { SetAttribute(SclDef.SCL_A_weak, value); }
        }
        /// <summary>
        /// The 'as' cast gives null both when there is no parent and when the parent is not a
        /// Server.
        /// </summary>
        public Server GetServer()
        {
            return GetParent() as Server;
        }
        /// <summary>
        /// Copies the XML deeply with the XElement copy constructor and passes createXElement as
        /// true, whereas loading passes false. Returns null when there is no parent or the target
        /// has no Authentication list from GetList.
        /// </summary>
        public Authentication Duplicate(SclElement sclElement = null, Authentication reference = null, SclPosition positionReference = SclPosition.After)
        {
            Authentication newElement = null;
            var parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
            {
                var list = parent.GetList(SclDef.SCL_E_Authentication);
                if (list != null)
                {
                    var node = new XElement(GetXElement());
                    if (node != null)
                    {
                        // The new object is attached to the element that supplied the list.
                        newElement = CreateAndAddToList(parent, node, list, true, reference, positionReference);
                    }
                }
            }
            return newElement;
        }
        /// <summary>
        /// The typed reference wins over referenceNoTyped when both are given. The object registers
        /// itself with its parent through AddChild(this, 0) only when a parent exists, and
        /// OnCreated runs after that registration.
        /// </summary>
        public Authentication(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, Authentication reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }
        /// <summary>
        /// The manager comes from the parent when there is one, otherwise from elementMng; with
        /// neither, nothing is built and null is returned.
        /// </summary>
        public static Authentication CreateAndAddToList(SclElement parent, XElement node, List<SclElement> authentications = null, bool createXElement = false, Authentication reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Authentication newItem = null;
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttr = null;
                var attributes = new List<SclAttributeDefinition>();
                if (attributes != null)
                {
				// The definitions are added in nested ifs, so each SclAttributeDefinition.Create
				// must return non-null before the next runs. The object is only constructed, and
				// only placed in the list, when all five succeed; otherwise the method returns
				// null.
				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_certificate, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_none, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_password, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_strong, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_weak, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);
                    // The constructor has already added the object as a child of parent, even if
                    // the list placement below does not happen.
                    newItem = new Authentication(sclMng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
                    if (newItem != null)
                    {
                        if (authentications != null)
                        {
                            if (reference != null)
                            {
                                // Placement example: for the list [A, B, C] with reference B at
                                // index 1, After inserts at 2, giving [A, B, new, C], and Before
                                // inserts at 1. A reference not found in the list (-1) leaves the
                                // new item out of the list.
                                var positionRef = authentications.IndexOf(reference);
                                if (positionRef != -1)
                                {
                                    if (positionReference == SclPosition.After)
                                    {
                                        positionRef++;
                                    }
                                    authentications.Insert(positionRef, newItem);
                                }
                            }
                            else
                            {
                                // Without a reference, After appends and Before puts the item at
                                // index 0; any other SclPosition value leaves it out of the list.
                                if (positionReference == SclPosition.After)
                                {
                                    authentications.Add(newItem);
                                }
                                else if (positionReference == SclPosition.Before)
                                {
                                    authentications.Insert(0, newItem);
                                }
                            }
                        }
                    }}}}}}
                }
            }
            return newItem;
        }
        /// <summary>
        /// Returns null only when parentElement is null; a parent with no matching children yields
        /// an empty, declared list. parentItem is dereferenced, so it must not be null.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
			List<SclElement> list = null;
            if (parentElement != null)
            {
                // Only direct children in the SclDef.ns_scl namespace match; elements with the
                // same local name in another namespace are skipped.
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Authentication);
                list = new List<SclElement>();
                // The list is declared under the same element name that Duplicate later passes to
                // GetList.
                parentItem.DeclareElement(SclDef.SCL_E_Authentication, list, false, true);
                foreach (var node in nodes)
                {
                    // With no reference and After, each item is appended, so the list keeps
                    // document order.
                    CreateAndAddToList(parentItem, node, list, false, null, SclPosition.After, null, null);
                }
            }
            return list;
        }
    }
}
