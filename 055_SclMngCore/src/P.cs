/*
 * Wraps a P element of an SCL XML document, as loaded under PhysConn, and exposes its text and its
 * type and value attributes. LoadAndCreateList declares a P list on the parent item and fills it
 * through CreateAndAddToList, one wrapper per child node in document order. Duplicate deep-copies
 * an existing element's XML into the list its target parent holds.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class P : SclElement
{

        /// <summary>
        /// The text is the XElement's Value, which joins all descendant text nodes.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Changes go through SclOperation.EChange with the element's change-set value and number.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

		
		public string SclAtype
        {
             get { return GetAttribute(SclDef.SCL_A_type); }  
        	 set { SetAttribute(SclDef.SCL_A_type, value); }
        }		
		
		public string SclAvalue
        {
             get { return GetAttribute(SclDef.SCL_A_value); }  
        	 set { SetAttribute(SclDef.SCL_A_value, value); }
        }		
		
        /// <summary>
        /// sclElement overrides the default target, which is this element's own parent. The full
        /// subtree is copied and created with createXElement true. Null comes back when there is no
        /// parent or when the parent has no P list.
        /// </summary>
        public P Duplicate(SclElement sclElement = null, P reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            P item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_P);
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
        /// The base gets the typed reference when it is set, and referenceNoTyped otherwise. A
        /// non-null parent adds this wrapper as a child before OnCreated runs.
        /// </summary>
        public P(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, P reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static P CreateAndAddToList(SclElement parent, XElement node, List<SclElement> ps = null
            , bool createXElement = false, P reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            P item = null;

            // The manager is taken from the parent, falling back to elementMng only when there is
            // no parent. If neither exists, null is returned.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    // Definitions for type and value are created with the flag true. If either
                    // Create returns null, the wrapper is not built.
                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                    if (attrDef != null)
                    {
                        AttrDefs.Add(attrDef);

                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_value, true);
                        if (attrDef != null)
                        {
                            AttrDefs.Add(attrDef);

                            item = new P(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                            if (item != null && ps != null)
                            {
                                // With the reference at index i, the item goes to i+1 for After or
                                // to i for Before; for [p0, p1] with reference p0, After gives
                                // [p0, new, p1]. A reference missing from the list leaves the item
                                // unlisted but still returned. With no reference, After appends
                                // and Before inserts at 0.
                                if (reference != null)
                                {
                                    int idx = ps.IndexOf(reference);
                                    if (idx != -1)
                                    {
                                        if (positionReference == SclElement.SclPosition.After)
                                            idx++;
                                        ps.Insert(idx, item);
                                    }
                                }
                                else if (positionReference == SclElement.SclPosition.After)
                                    ps.Add(item);
                                else if (positionReference == SclElement.SclPosition.Before)
                                    ps.Insert(0, item);
                            }

                        }
                    }


               }
            }
            return item;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> items = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_P);
                items = new List<SclElement>();

                // The list is declared on the parent before it is filled. The final flag passed
                // here is false.
                parentItem.DeclareElement(SclDef.SCL_E_P, items, false, false);

                foreach (XElement node in itemElements)
                {
                    P.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
