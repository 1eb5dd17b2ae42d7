/*
 * Wraps one Address element, whose P children are held in a typed list and can also be looked up
 * by their type attribute. CreateAndAddToList builds the item with no attribute definitions,
 * places it in the caller's list and then loads the P list from the XML node; LoadAndCreateList
 * does this for each Address under a parent. AddOrUpdateP and GetP search the XML children for a
 * single P of a given type and read or write its text through the P object the manager maps to
 * that node.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net.NetworkInformation;
using System.Xml.Linq;
using System.Xml.Serialization;
using static SclMng.Core.SclAttributeDefinition;

namespace SclMng.Core
{
    /// <summary>
    /// SCL.Address -> SclElement
    /// </summary>
    public class Address : SclElement
    {
        // Children item
        private List<SclElement> Ps;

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
        }

        /// <summary>
        /// AddOrUpdateP
        /// </summary>
        /// <param name="type"></param>
        /// <param name="value"></param>
        public string AddOrUpdateP(string type, string value)
        {
            string lastValue = null;
            P foundP = null;
            // Matches come from the XML children, each mapped to its P object through GetSclElem,
            // not from the Ps list; the query is lazy, so it runs again for Count and for First.
            var ps = Element.Elements(SclDef.ns_scl + SclDef.SCL_E_P).Where(el => (GetMng().GetSclElem(el) as P).SclAtype == type);
            // Only a single match is updated in place; with none a new P is added, and with two or
            // more a further P is added as well, since this branch handles every count other than
            // one.
            if(ps.Count() == 1)
            {
                var pa = GetMng().GetSclElem(ps.First());
                if (pa is P)
                {
                    foundP = pa as P;
                    // The previous text becomes the return value: updating a P of type T from A to
                    // B returns A.
                    lastValue = foundP.GetValue();
                }
            }
            else
            {
                // Add p
                var node = new XElement(SclDef.ns_scl + SclDef.SCL_E_P,
                        new XAttribute(SclDef.SCL_A_type, type));
                // The new P gets its type attribute here and its text below, so when a P is added
                // the method returns null.
                foundP = P.CreateAndAddToList(this, node, Ps, true);
            }

            if(foundP != null)
            {
                // Runs for both the found and the newly added P, so the given value ends up as the
                // text of the P the method settled on.
                foundP.SetValue(value);
            }
            return lastValue;
        }

        /// <summary>
        /// GetP
        /// </summary>
        /// <param name="type"></param>
        /// <param name="priv"></param>
        public string GetP(string type, out P priv)
        {
            string value = null;
            priv = null;
            // Same single-match rule as AddOrUpdateP: with zero or several matches both the return
            // value and priv stay null, and nothing is added.
            var ps = Element.Elements(SclDef.ns_scl + SclDef.SCL_E_P).Where(el => (GetMng().GetSclElem(el) as P).SclAtype == type);
            if (ps.Count() == 1)
            {
                var pa = GetMng().GetSclElem(ps.First());
                if (pa is P)
                {
                    priv = pa as P;
                    value = priv.GetValue();
                }
            }
            return value;
        }

        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        // Child element P
        public P AddP(XElement node,
            P reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return P.CreateAndAddToList(this, node, Ps, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveP(P p)
        {
            // The P leaves the typed list before RemoveChild runs, and the XElement RemoveChild
            // returns is handed back.
            Ps.Remove(p);
            var parent = GetParent();
            return RemoveChild(p);
        }

        // Get child element P
        public ReadOnlyCollection<P> GetPs() {
            // A snapshot copied at call time; P entries added later through AddP or AddOrUpdateP
            // are not in it.
            List<P> lst = new List<P>();
            foreach (var item in Ps)
            {
                lst.Add(item as P);
            }
            return lst.AsReadOnly();
        }
        
        /// <summary>
        /// Duplicate SCL.Address
        /// </summary>
        /// <param name="sclElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <returns></returns>
        public Address Duplicate(SclElement sclElement = null, Address reference = null, SclPosition positionReference = SclPosition.After)
        {
            Address addressCreated = null;
            // Without an explicit target the copy becomes a sibling under this element's parent;
            // null comes back when there is no parent or no Address list.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var sclElemList = parent.GetList(SclDef.SCL_E_Address);
                if (sclElemList != null)
                {
                    var node1 = new XElement(GetXElement());
                    if (node1 != null)
                    {
                        // Like AccessPoint.Duplicate, the copy is parented to the list's owner, and
                        // the P children are copied with it.
                        addressCreated = CreateAndAddToList(parent, node1, sclElemList, true, reference, positionReference);
                    }
                }
            }

            return addressCreated;
        }

        /// <summary>
        /// Address constructor, should only be called in SclElementMng.CreateAndAddSclElement
        /// </summary>
        /// <param name="sclMng"></param>
        /// <param name="parent"></param>
        /// <param name="xelement"></param>
        /// <param name="sclAttributeDefinition"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="referenceNoTyped"></param>
        public Address(SclElementMng sclMng, SclElement parent, 
            XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, 
            Address reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference ?? referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                // As in AccessPoint, the item is passed to the parent's AddChild before OnCreated,
                // which here does nothing.
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// CreateAndAddToList
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="node"></param>
        /// <param name="addresss"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="elementMng"></param>
        /// <param name="referenceNoTyped"></param>
        /// <returns></returns>
        public static Address CreateAndAddToList(SclElement parent,
        XElement node,
        List<SclElement> addresss = null,
        bool createXElement = false,
        Address reference = null,
        SclPosition positionReference = SclPosition.After,
        SclElementMng elementMng = null,
        SclElement referenceNoTyped = null)
        {
            Address item = null;
            // With neither a parent nor elementMng there is no manager, and null is returned.
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                // Address declares no attribute definitions, so the constructor receives an empty
                // list, unlike AccessPoint and BDA, which declare one per attribute property.
                var attrDefLst = new List<SclAttributeDefinition>();
                if (attrDefLst != null) 
                {
                    item = new Address(sclMng, parent, node,
                        attrDefLst, createXElement, reference, positionReference, referenceNoTyped);
                    if (item != null)
                    {
                        if (addresss != null)
                        {
                            if (reference != null)
                            {
                                // After places the new Address at the reference's index plus one
                                // and Before at the index itself; a reference missing from the
                                // list leaves the new Address out of it.
                                var index = addresss.IndexOf(reference);
                                if (index != -1)
                                {
                                    // before(0), after(1)
                                    if (positionReference == SclPosition.After)
                                    {
                                        index++;
                                    }
                                    addresss.Insert(index, item);
                                }
                            }
                            else
                            {
                                // Without a reference, After appends and Before inserts at the
                                // front.
                                if (positionReference == SclPosition.After)
                                {
                                    addresss.Add(item);
                                }
                                else if (positionReference == SclPosition.Before)
                                {
                                    addresss.Insert(0, item);
                                }
                            }
                        }

                        // P children are loaded only after the item is placed, so every P is
                        // created with the finished Address as its parent.
                        item.Ps = P.LoadAndCreateList(node, item);
                    }
                }
            }
            return item;
        }

        /// <summary>
        /// CreateAddressList
        /// </summary>
        /// <param name="parentElement"></param>
        /// <param name="parentItem"></param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(
            XElement parentElement,
            SclElement parentItem)
        {
            List<SclElement> addresss = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Address);
                // Create or get list of (Address)
                addresss = new List<SclElement>();
                // Unlike AccessPoint and BDA, the list is declared with its last flag set to true;
                // a null parentElement returns null without declaring anything.
                parentItem.DeclareElement(SclDef.SCL_E_Address, addresss, false, true);
                foreach (XElement node in nodes)
                {
                    CreateAndAddToList(parentItem, node, addresss);
                }
            }
            return addresss;
        }

    }
}
