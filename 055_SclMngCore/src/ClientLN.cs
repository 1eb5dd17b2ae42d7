/*
 * Wraps a ClientLN XML element as an SclElement, with six string attribute properties backed by
 * the base GetAttribute/SetAttribute. LoadAndCreateList collects the matching children of a parent
 * element into a list declared on the parent wrapper. CreateAndAddToList is the common
 * construction path for both loading and Duplicate: it resolves the manager, builds the attribute
 * definitions, constructs the object (which registers with its parent) and positions it in the
 * list.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
	public class ClientLN : SclElement
	{
		/// <summary>
		/// Returns the concatenated text of all descendant text nodes, or an empty string when
		/// there is none.
		/// </summary>
		public string GetValue()
		{
			return GetXElement().Value;
		}
		/// <summary>
		/// Writes through SclOperation.EChange with this element's change-set value and number, not
		/// by setting XElement.Value directly.
		/// </summary>
		public void SetValue(string s)
		{
			SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
		}
		public string SclAapRef
		{
			get { return GetAttribute(SclDef.SCL_A_apRef); }
			set { SetAttribute(SclDef.SCL_A_apRef, value); }
		}
		public string SclAdesc
		{
			get { return GetAttribute(SclDef.SCL_A_desc); }
			set { SetAttribute(SclDef.SCL_A_desc, value); }
		}
		public string SclAiedName
		{
			get { return GetAttribute(SclDef.SCL_A_iedName); }
			set { SetAttribute(SclDef.SCL_A_iedName, value); }
		}
		public string SclAlnClass
		{
			get { return GetAttribute(SclDef.SCL_A_lnClass); }
			set { SetAttribute(SclDef.SCL_A_lnClass, value); }
		}
		public string SclAlnInst
		{
			get { return GetAttribute(SclDef.SCL_A_lnInst); }
			set { SetAttribute(SclDef.SCL_A_lnInst, value); }
		}
		public string SclAprefix
		{
			get { return GetAttribute(SclDef.SCL_A_prefix); }
			set { SetAttribute(SclDef.SCL_A_prefix, value); }
		}
		/// <summary>
		/// Null when there is no parent or the parent is not an RptEnabled.
		/// </summary>
		public RptEnabled GetRptEnabled()
		{
			return GetParent() as RptEnabled;
		}
		/// <summary>
		/// Copies the XML and adds the copy to the ClientLN list of sclElement, or of the current
		/// parent when sclElement is null. The wrapper is parented to the list's owner. Returns
		/// null when no list is declared.
		/// </summary>
		public ClientLN Duplicate(SclElement sclElement = null, ClientLN reference = null, SclPosition positionReference = SclPosition.After)
		{
			ClientLN newElement = null;
			var parent = (sclElement == null) ? GetParent() : sclElement;
			if (parent != null)
			{
				var list = parent.GetList(SclDef.SCL_E_ClientLN);
				if (list != null)
				{
					// The XElement copy constructor copies attributes and descendants, so the
					// duplicate does not share nodes with the source.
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
		/// The typed reference takes priority over referenceNoTyped for the base constructor.
		/// AddChild(this, 0) runs only with a non-null parent, and OnCreated runs last.
		/// </summary>
		public ClientLN(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ClientLN reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
		{
			if (parent != null)
			{
				GetParent().AddChild(this, 0);
			}
			OnCreated(sclMng, parent, xelement);
		}
		/// <summary>
		/// With a null parent the manager must come from elementMng; if both are null, the method
		/// returns null without constructing anything.
		/// </summary>
		public static ClientLN CreateAndAddToList(SclElement parent, XElement node, List<SclElement> clientLNs = null, bool createXElement = false, ClientLN reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
		{
			ClientLN newItem = null;
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if (sclMng != null)
			{
				SclAttributeDefinition sclAttr = null;
				var attributes = new List<SclAttributeDefinition>();
				if (attributes != null)
				{
				// Six nested null checks: each Create result must be non-null before the next
				// definition is made, and the object is constructed only when all six are present.
				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_apRef, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_iedName, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_lnInst, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);
					newItem = new ClientLN(sclMng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
					if (newItem != null)
					{
						if (clientLNs != null)
						{
							if (reference != null)
							{
								// Example: in [A, B] with reference A at index 0, After inserts at
								// 1 and Before at 0. If the reference is not in the list, the item
								// is still a child of parent but is not listed.
								var positionRef = clientLNs.IndexOf(reference);
								if (positionRef != -1)
								{
									if (positionReference == SclPosition.After)
									{
										positionRef++;
									}
									clientLNs.Insert(positionRef, newItem);
								}
							}
							else
							{
								// Without a reference, After appends and Before inserts at the
								// front; other SclPosition values skip list placement.
								if (positionReference == SclPosition.After)
								{
									clientLNs.Add(newItem);
								}
								else if (positionReference == SclPosition.Before)
								{
									clientLNs.Insert(0, newItem);
								}
							}
						}
					}}}}}}}
				}
			}
			return newItem;
		}
		/// <summary>
		/// Returns null for a null parentElement, otherwise a list, possibly empty, holding
		/// matching namespaced children in document order. parentItem must be non-null.
		/// </summary>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
			List<SclElement> list = null;
			if (parentElement != null)
			{
				var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ClientLN);
				list = new List<SclElement>();
				// This declaration passes false, false as the last two flags, where the other
				// element types shown here pass false, true.
				parentItem.DeclareElement(SclDef.SCL_E_ClientLN, list, false, false);
				foreach (var node in nodes)
				{
					CreateAndAddToList(parentItem, node, list, false, null, SclPosition.After, null, null);
				}
			}
			return list;
		}
	}
}
