/*
 * Wraps a MaxTime element of an SCL XML document as an SclElement whose parent is expected to be a
 * GSE, and exposes its text and its multiplier, unit and value attributes. LoadAndCreateList
 * registers a list on the parent item and fills it with one wrapper per MaxTime child node.
 * CreateAndAddToList builds a single wrapper and places it in such a list. Duplicate deep-copies
 * existing XML and sends it down the same path.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class MaxTime : SclElement
{

        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Text changes go through SclOperation.EChange with this element's change-set value and
        /// number, rather than being assigned to the XElement.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

		
		public string SclAmultiplier
        {
             get { return GetAttribute(SclDef.SCL_A_multiplier); }  
        	 set { SetAttribute(SclDef.SCL_A_multiplier, value); }
        }		
		
		public string SclAunit
        {
             get { return GetAttribute(SclDef.SCL_A_unit); }  
        	 set { SetAttribute(SclDef.SCL_A_unit, value); }
        }		
		
		public string SclAvalue
        {
             get { return GetAttribute(SclDef.SCL_A_value); }  
        	 set { SetAttribute(SclDef.SCL_A_value, value); }
        }		
		
		/// <summary>
		/// Returns null when there is no parent or when the parent is not a GSE.
		/// </summary>
		public GSE GetGSE()
		{
			return GetParent() as GSE;
		}		
		
        /// <summary>
        /// The target parent defaults to this element's own parent. The XElement copy constructor
        /// copies the whole subtree. Null is returned when there is no parent or when the parent
        /// keeps no MaxTime list.
        /// </summary>
        public MaxTime Duplicate(SclElement sclElement = null, MaxTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            MaxTime item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_MaxTime);
                if (items != null)
                {
                    XElement node = new XElement(this.GetXElement());
                    if (node != null)
                        item = CreateAndAddToList(parent, node, items, true, reference, positionReference);
                }

            }

            return item;
        }

        /// <summary>
        /// A typed reference wins over referenceNoTyped when both are given. A given parent gets
        /// this wrapper as a child before OnCreated runs.
        /// </summary>
        public MaxTime(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, MaxTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static MaxTime CreateAndAddToList(SclElement parent, XElement node, List<SclElement> maxTimes = null
            , bool createXElement = false, MaxTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            MaxTime item = null;

            // The manager comes from the parent when there is one, so elementMng only matters when
            // there is no parent. With neither, null is returned.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_multiplier, true);
                    if (attrDef != null)
                    {
                        AttrDefs.Add(attrDef);

                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_unit, true);
                        if (attrDef != null)
                        {
                            AttrDefs.Add(attrDef);

                            attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                            if (attrDef != null)
                            {
                                AttrDefs.Add(attrDef);

                                item = new MaxTime(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                                if (item != null && maxTimes != null)
                                {
                                    // For a list [a, b, c] with reference b at index 1, After
                                    // inserts at 2 giving [a, b, new, c], and Before inserts at 1
                                    // giving [a, new, b, c]. If the reference is not in the list,
                                    // the item is created and returned but not listed. Without a
                                    // reference, After appends and Before inserts at index 0.
                                    if (reference != null)
                                    {
                                        int idx = maxTimes.IndexOf(reference);
                                        if (idx != -1)
                                        {
                                            if (positionReference == SclElement.SclPosition.After)
                                                idx++;
                                            maxTimes.Insert(idx, item);
                                        }
                                    }
                                    else if (positionReference == SclElement.SclPosition.After)
                                        maxTimes.Add(item);
                                    else if (positionReference == SclElement.SclPosition.Before)
                                        maxTimes.Insert(0, item);
                                }

                            }
                        }
                    }


                }
            }
            return item;
        }

        /// <summary>
        /// A null parentElement returns null and declares nothing. Otherwise parentItem is
        /// dereferenced, so it must be non-null.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> items = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_MaxTime);
                items = new List<SclElement>();

                // The list is declared on the parent before it is filled, so each wrapper created
                // below lands in the registered list in document order.
                parentItem.DeclareElement(SclDef.SCL_E_MaxTime, items, false, true);

                foreach (XElement node in itemElements)
                {
                    MaxTime.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
