/*
 * Wraps an OptFields element of an SCL XML document, normally under a ReportControl, and exposes
 * its text and eight attributes: bufOvfl, configRef, dataRef, dataSet, entryID, reasonCode, seqNum
 * and timeStamp. LoadAndCreateList declares an OptFields list on the parent item and fills it by
 * calling CreateAndAddToList once per matching child node, in document order. CreateAndAddToList
 * builds the attribute definitions, constructs the wrapper and positions it in the list. Duplicate
 * sends a deep copy of existing XML through the same method.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class OptFields : SclElement
{

        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Writes go through SclOperation.EChange with this element's change-set value and number,
        /// instead of setting XElement.Value.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

		
		/// <summary>
		/// Each attribute property below reads and writes one named attribute through the base
		/// GetAttribute and SetAttribute helpers.
		/// </summary>
		public string SclAbufOvfl
        {
             get { return GetAttribute(SclDef.SCL_A_bufOvfl); }  
        	 set { SetAttribute(SclDef.SCL_A_bufOvfl, value); }
        }		
		
		public string SclAconfigRef
        {
             get { return GetAttribute(SclDef.SCL_A_configRef); }  
        	 set { SetAttribute(SclDef.SCL_A_configRef, value); }
        }		
		
		public string SclAdataRef
        {
             get { return GetAttribute(SclDef.SCL_A_dataRef); }  
        	 set { SetAttribute(SclDef.SCL_A_dataRef, value); }
        }		
		
		public string SclAdataSet
        {
             get { return GetAttribute(SclDef.SCL_A_dataSet); }  
        	 set { SetAttribute(SclDef.SCL_A_dataSet, value); }
        }		
		
		public string SclAentryID
        {
             get { return GetAttribute(SclDef.SCL_A_entryID); }  
        	 set { SetAttribute(SclDef.SCL_A_entryID, value); }
        }		
		
		public string SclAreasonCode
        {
             get { return GetAttribute(SclDef.SCL_A_reasonCode); }  
        	 set { SetAttribute(SclDef.SCL_A_reasonCode, value); }
        }		
		
		public string SclAseqNum
        {
             get { return GetAttribute(SclDef.SCL_A_seqNum); }  
        	 set { SetAttribute(SclDef.SCL_A_seqNum, value); }
        }		
		
		public string SclAtimeStamp
        {
             get { return GetAttribute(SclDef.SCL_A_timeStamp); }  
        	 set { SetAttribute(SclDef.SCL_A_timeStamp, value); }
        }		
		
		/// <summary>
		/// Returns null if there is no parent or if the parent is not a ReportControl.
		/// </summary>
		public ReportControl GetReportControl()
		{
			return GetParent() as ReportControl;
		}		
		
        /// <summary>
        /// The copy goes into sclElement's OptFields list when sclElement is given, and into this
        /// element's parent's list otherwise. The new XElement copies the whole subtree. Null is
        /// returned when no parent exists or when it has no OptFields list.
        /// </summary>
        public OptFields Duplicate(SclElement sclElement = null, OptFields reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            OptFields item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_OptFields);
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
        /// referenceNoTyped is used only when the typed reference is null. A non-null parent
        /// receives the wrapper as a child before OnCreated runs.
        /// </summary>
        public OptFields(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, OptFields reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static OptFields CreateAndAddToList(SclElement parent, XElement node, List<SclElement> optFieldss = null
            , bool createXElement = false, OptFields reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            OptFields item = null;

            // With no parent, the manager comes from elementMng. If that is also null, nothing is
            // built and null is returned.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    // Eight definitions are added in the order bufOvfl, configRef, dataRef,
                    // dataSet, entryID, reasonCode, seqNum, timeStamp, each created with the flag
                    // true. Because the calls are nested, a null from any Create skips
                    // construction and returns null.
                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_bufOvfl, true);
                    if (attrDef != null)
                    {
                        AttrDefs.Add(attrDef);

                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_configRef, true);
                        if (attrDef != null)
                        {
                            AttrDefs.Add(attrDef);

                            attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_dataRef, true);
                            if (attrDef != null)
                            {
                                AttrDefs.Add(attrDef);

                                attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_dataSet, true);
                                if (attrDef != null)
                                {
                                    AttrDefs.Add(attrDef);

                                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_entryID, true);
                                    if (attrDef != null)
                                    {
                                        AttrDefs.Add(attrDef);

                                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_reasonCode, true);
                                        if (attrDef != null)
                                        {
                                            AttrDefs.Add(attrDef);

                                            attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_seqNum, true);
                                            if (attrDef != null)
                                            {
                                                AttrDefs.Add(attrDef);

                                                attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_timeStamp, true);
                                                if (attrDef != null)
                                                {
                                                    AttrDefs.Add(attrDef);

                                                    // The wrapper is built only after all eight
                                                    // definitions exist, and it receives the collected
                                                    // list.
                                                    item = new OptFields(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                                                    if (item != null && optFieldss != null)
                                                    {
                                                        // The slot is the reference's index, plus one for
                                                        // After: with [x, y] and reference y at index 1,
                                                        // After inserts at 2 (the end) and Before inserts at
                                                        // 1. A reference that is not in the list leaves the
                                                        // wrapper created but outside the list. With no
                                                        // reference, After appends and Before inserts at
                                                        // index 0; any other position value leaves the list
                                                        // unchanged.
                                                        if (reference != null)
                                                        {
                                                            int idx = optFieldss.IndexOf(reference);
                                                            if (idx != -1)
                                                            {
                                                                if (positionReference == SclElement.SclPosition.After)
                                                                    idx++;
                                                                optFieldss.Insert(idx, item);
                                                            }
                                                        }
                                                        else if (positionReference == SclElement.SclPosition.After)
                                                            optFieldss.Add(item);
                                                        else if (positionReference == SclElement.SclPosition.Before)
                                                            optFieldss.Insert(0, item);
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
        /// A null parentElement gives null and no declaration. Otherwise parentItem must be
        /// non-null.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> items = null;

            if (parentElement != null)
            {
                // Only direct children named OptFields in the SCL namespace are matched.
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_OptFields);
                items = new List<SclElement>();

                // The list is declared on the parent before it is filled, so the wrappers created
                // below end up in the very list the parent holds. The final flag passed here is
                // true.
                parentItem.DeclareElement(SclDef.SCL_E_OptFields, items, false, true);

                foreach (XElement node in itemElements)
                {
                    OptFields.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
