/*
 * Wraps a PhysConn element of an SCL XML document, normally under a ConnectedAP, with its text,
 * desc and type attributes and three child collections of Text, Private and P wrappers.
 * CreateAndAddToList builds the wrapper, places it in the caller's list, and then loads each child
 * collection from the node's own children; so these lists are set only for wrappers made through
 * that method. The Add and Remove methods work on these lists together with the element's
 * children. Duplicate deep-copies the XML, so the copied children get new wrappers too.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

using SclMng.Core;

namespace SclMng.Core
{
public class PhysConn : SclElement
{
		/// <summary>
		/// Filled by CreateAndAddToList from the Text children of the node and null until then. The
		/// Add, Remove and Get methods rely on it having been loaded.
		/// </summary>
		private List<SclElement> Texts = null;

		private List<SclElement> Privates = null;

		private List<SclElement> Ps = null;


        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

		
		public string SclAdesc
        {
             get { return GetAttribute(SclDef.SCL_A_desc); }  
        	 set { SetAttribute(SclDef.SCL_A_desc, value); }
        }		
		
		public string SclAtype
        {
             get { return GetAttribute(SclDef.SCL_A_type); }  
        	 set { SetAttribute(SclDef.SCL_A_type, value); }
        }		
		
		public ConnectedAP GetConnectedAP()
		{
			return GetParent() as ConnectedAP;
		}

        /// <summary>
        /// Creates a Text under this element with createXElement true and places it in Texts. The
        /// manager comes from this element, so none is passed.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
			, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, null, referenceNoTyped);
        }		

        /// <summary>
        /// The wrapper is removed from Texts first, and the XElement returned by RemoveChild is
        /// passed back to the caller.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            this.Texts.Remove(text);
            SclElement parent = (SclElement)GetParent();

            return RemoveChild(text);
        }

        public Private AddPrivate(XElement node, Private reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
			, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, null, referenceNoTyped);
        }		

        public XElement RemovePrivate(Private @private)
        {
            this.Privates.Remove(@private);
            SclElement parent = (SclElement)GetParent();

            return RemoveChild(@private);
        }

        public P AddP(XElement node, P reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
			, SclElement referenceNoTyped = null)
        {
            return P.CreateAndAddToList(this, node, this.Ps, true, reference, positionReference, null, referenceNoTyped);
        }		

        public XElement RemoveP(P p)
        {
            this.Ps.Remove(p);
            SclElement parent = (SclElement)GetParent();

            return RemoveChild(p);
        }

        /// <summary>
        /// Returns the Text only when exactly one is loaded; zero or several give null.
        /// </summary>
        public Text GetText()
        {
			Text item = null;
			
            if (Texts.Count == 1)
            {
				item = this.Texts.First() as Text;                     
            }

            return item;
        }

        /// <summary>
        /// Builds a new read-only, typed copy of the Privates list. Because of the as cast, an
        /// entry that is not a Private would appear as null.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> items = new List<Private>();
            foreach (SclElement item in Privates)
            {
                items.Add(item as Private);
            }

            return items.AsReadOnly();
        }		
	
        public ReadOnlyCollection<P> GetPs()
        {
            List<P> items = new List<P>();
            foreach (SclElement item in Ps)
            {
                items.Add(item as P);
            }

            return items.AsReadOnly();
        }		
	
        /// <summary>
        /// The copy covers the whole subtree, so the new PhysConn's Text, Private and P children
        /// are loaded into fresh wrappers. Null is returned when there is no parent or when the
        /// parent has no PhysConn list.
        /// </summary>
        public PhysConn Duplicate(SclElement sclElement = null, PhysConn reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            PhysConn item = null;

            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                List<SclElement> items = parent.GetList(SclDef.SCL_E_PhysConn);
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
        /// The base gets the typed reference if it is set, and referenceNoTyped otherwise. A
        /// non-null parent adds the wrapper as a child before OnCreated runs.
        /// </summary>
        public PhysConn(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, PhysConn reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null) ((SclElement)GetParent()).AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static PhysConn CreateAndAddToList(SclElement parent, XElement node, List<SclElement> physConns = null
            , bool createXElement = false, PhysConn reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After
            , SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            PhysConn item = null;

            // The manager comes from the parent, or from elementMng when there is no parent. With
            // neither, null is returned.
            SclElementMng mng = (parent != null) ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition attrDef = null;
                List<SclAttributeDefinition> AttrDefs = new List<SclAttributeDefinition>();

                if (AttrDefs != null)
                {
                    attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (attrDef != null)
                    {
                        AttrDefs.Add(attrDef);

                        attrDef = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                        if (attrDef != null)
                        {
                            AttrDefs.Add(attrDef);

                            item = new PhysConn(mng, parent, node, AttrDefs, createXElement, reference, positionReference, referenceNoTyped);

                            if (item != null)
                            {
                                if (physConns != null)
                                {
                                    // With the reference at index i, the item is inserted at i+1
                                    // for After or at i for Before. A reference not in the list
                                    // leaves the item unlisted. Without a reference, After appends
                                    // and Before inserts at 0.
                                    if (reference != null)
                                    {
                                        int idx = physConns.IndexOf(reference);
                                        if (idx != -1)
                                        {
                                            if (positionReference == SclElement.SclPosition.After)
                                                idx++;
                                            physConns.Insert(idx, item);
                                        }
                                    }
                                    else if (positionReference == SclElement.SclPosition.After)
                                        physConns.Add(item);
                                    else if (positionReference == SclElement.SclPosition.Before)
                                        physConns.Insert(0,item);
                                }

                                // The child lists are loaded even when no list was passed. Each
                                // wrapper gets its Texts, Privates and Ps from its own node, after
                                // it has been placed in physConns.
                                item.Texts = Text.LoadAndCreateList(node, item);

                                item.Privates = Private.LoadAndCreateList(node, item);

                                item.Ps = P.LoadAndCreateList(node, item);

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
                IEnumerable<XElement> itemElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_PhysConn);
                items = new List<SclElement>();

                // The list is declared on the parent before it is filled, so the wrappers built
                // below land in the registered list in document order.
                parentItem.DeclareElement(SclDef.SCL_E_PhysConn, items, false, false);

                foreach (XElement node in itemElements)
                {
                    PhysConn.CreateAndAddToList(parentItem, node, items);
                }
            }
            return items;
        }
    }

}
