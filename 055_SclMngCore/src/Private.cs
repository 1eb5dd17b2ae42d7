/*
 * Wraps a Private element of an SCL XML document and exposes its text and its source and type
 * attributes. LoadAndCreateList declares a Private list on the parent item and fills it through
 * CreateAndAddToList, one wrapper per child node in document order. PhysConn.AddPrivate and
 * Duplicate also go through CreateAndAddToList, with createXElement set to true.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class Private : SclElement
{

        /// <summary>
        /// XElement.Value joins all descendant text, so the text of nested elements is included.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Goes through SclOperation.EChange with this element's change-set value and number,
        /// rather than assigning to the XElement.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

		
		public string SclAsource
        {
             get { return GetAttribute(SclDef.SCL_A_source); }  
        	 set { SetAttribute(SclDef.SCL_A_source, value); }
        }		
		
		public string SclAtype
        {
             get { return GetAttribute(SclDef.SCL_A_type); }  
        	 set { SetAttribute(SclDef.SCL_A_type, value); }
        }		
		
        /// <summary>
        /// The target defaults to this element's parent, and the whole subtree is copied. Null
        /// results when no parent exists or when it keeps no Private list.
        /// </summary>
        public Private Duplicate(SclElement sclElement = null, Private reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            Private item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_Private);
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
        /// The typed reference takes priority over referenceNoTyped. A non-null parent gets this
        /// wrapper as a child before OnCreated runs.
        /// </summary>
        public Private(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, Private reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static Private CreateAndAddToList(SclElement parent, XElement node, List<SclElement> privates = null
            , bool createXElement = false, Private reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Private item = null;

            // elementMng is used only when there is no parent. With no manager at all, null is
            // returned.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    // The source and type definitions are created with the flag true. A null from
                    // either one stops construction.
                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_source, true);
                    if (attrDef != null)
                    {
                        AttrDefs.Add(attrDef);

                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                        if (attrDef != null)
                        {
                            AttrDefs.Add(attrDef);

                            item = new Private(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                            if (item != null && privates != null)
                            {
                                // The item goes at the reference's index for Before, or one past
                                // it for After; for [r] with reference r, After gives [r, new]. A
                                // reference that is not in the list leaves the item returned but
                                // not listed. With no reference, After appends and Before inserts
                                // at 0.
                                if (reference != null)
                                {
                                    int idx = privates.IndexOf(reference);
                                    if (idx != -1)
                                    {
                                        if (positionReference == SclElement.SclPosition.After)
                                            idx++;
                                        privates.Insert(idx, item);
                                    }
                                }
                                else if (positionReference == SclElement.SclPosition.After)
                                    privates.Add(item);
                                else if (positionReference == SclElement.SclPosition.Before)
                                    privates.Insert(0, item);
                            }

                        }
                    }


               }
            }
            return item;
        }

        /// <summary>
        /// A null parentElement returns null and declares nothing. Otherwise parentItem must be
        /// non-null.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> items = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Private);
                items = new List<SclElement>();

                // The list is declared before it is filled, so the wrappers built in the loop land
                // in the list the parent holds. The final flag passed here is false.
                parentItem.DeclareElement(SclDef.SCL_E_Private, items, false, false);

                foreach (XElement node in itemElements)
                {
                    Private.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
