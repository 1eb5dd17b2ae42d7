/*
 * Wraps a MinTime element of an SCL XML document, normally a child of a GSE, and gives access to
 * its text and to its multiplier, unit and value attributes. Loading goes through
 * LoadAndCreateList, which declares a list on the parent item and then calls CreateAndAddToList
 * for each MinTime child node. Duplicate copies an element's XML and sends it down that same
 * creation path into the parent's registered list.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class MinTime : SclElement
{

        /// <summary>
        /// XElement.Value concatenates all descendant text, so the text of child elements is
        /// included too.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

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
		/// The as cast gives null for a missing parent or for a parent of another type.
		/// </summary>
		public GSE GetGSE()
		{
			return GetParent() as GSE;
		}		
		
        /// <summary>
        /// Passing sclElement copies into another parent's MinTime list. The copy is a full
        /// XElement subtree and is created with createXElement set to true. Null results when no
        /// parent is found or when it has no MinTime list.
        /// </summary>
        public MinTime Duplicate(SclElement sclElement = null, MinTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            MinTime item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_MinTime);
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
        /// The base receives the typed reference if it is set, and referenceNoTyped otherwise. The
        /// wrapper is added to a non-null parent's children, and only then is OnCreated called.
        /// </summary>
        public MinTime(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, MinTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static MinTime CreateAndAddToList(SclElement parent, XElement node, List<SclElement> minTimes = null
            , bool createXElement = false, MinTime reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            MinTime item = null;

            // Without a parent, the manager must come from elementMng. If both are missing, the
            // method returns null and builds nothing.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    // Definitions are built for multiplier, unit and value in that order. A null
                    // from any Create call stops construction, and the method returns null.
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

                                item = new MinTime(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                                if (item != null && minTimes != null)
                                {
                                    // When the reference is found at index i, After inserts at i+1
                                    // and Before inserts at i; so with the reference at index 0 of
                                    // a two-item list, After places the item at position 1. If the
                                    // reference is absent, the wrapper is returned without being
                                    // listed. With no reference, After appends and Before inserts
                                    // at index 0.
                                    if (reference != null)
                                    {
                                        int idx = minTimes.IndexOf(reference);
                                        if (idx != -1)
                                        {
                                            if (positionReference == SclElement.SclPosition.After)
                                                idx++;
                                            minTimes.Insert(idx, item);
                                        }
                                    }
                                    else if (positionReference == SclElement.SclPosition.After)
                                        minTimes.Add(item);
                                    else if (positionReference == SclElement.SclPosition.Before)
                                        minTimes.Insert(0, item);
                                }

                            }
                        }
                    }
 
 
               }
            }
            return item;
        }

        /// <summary>
        /// A null parentElement yields null with no declaration. A non-null parentElement needs a
        /// non-null parentItem.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> items = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_MinTime);
                items = new List<SclElement>();

                // Declaring the empty list first means every wrapper created in the loop is added,
                // in document order, to the list the parent already holds.
                parentItem.DeclareElement(SclDef.SCL_E_MinTime, items, false, true);

                foreach (XElement node in itemElements)
                {
                    MinTime.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
