/*
 * Wraps a ConfLNs XML element as an SclElement, exposing the fixLnInst and fixPrefix attributes as
 * string properties. LoadAndCreateList collects the matching children of a parent element into a
 * list declared on the parent wrapper. Both loading and Duplicate go through CreateAndAddToList,
 * which resolves the manager, registers the two attribute definitions, constructs the object
 * (which attaches itself to its parent) and inserts it into the list.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
	public class ConfLNs : SclElement
	{
		public string GetValue()
		{
			return GetXElement().Value;
		}
		public void SetValue(string s)
		{
			SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
		}
		/// <summary>
		/// Read and written through GetAttribute/SetAttribute, keyed by the same SclDef names that
		/// are registered in CreateAndAddToList.
		/// </summary>
		public string SclAfixLnInst
		{
			get { return GetAttribute(SclDef.SCL_A_fixLnInst); }
			set { SetAttribute(SclDef.SCL_A_fixLnInst, value); }
		}
		public string SclAfixPrefix
		{
			get { return GetAttribute(SclDef.SCL_A_fixPrefix); }
			set { SetAttribute(SclDef.SCL_A_fixPrefix, value); }
		}
		public Services GetServices()
		{
			return GetParent() as Services;
		}
		/// <summary>
		/// Copies the XML into the ConfLNs list of sclElement, or of the current parent. The
		/// wrapper is parented to the list's owner. Returns null when no list is declared.
		/// </summary>
		public ConfLNs Duplicate(SclElement sclElement = null, ConfLNs reference = null, SclPosition positionReference = SclPosition.After)
		{
			ConfLNs newElement = null;
			var parent = (sclElement == null) ? GetParent() : sclElement;
			if (parent != null)
			{
				var list = parent.GetList(SclDef.SCL_E_ConfLNs);
				if (list != null)
				{
					// Deep copy, so the duplicate's XML is independent of the source element.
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
		/// referenceNoTyped is used only when the typed reference is null. The object attaches to a
		/// non-null parent before OnCreated runs.
		/// </summary>
		public ConfLNs(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfLNs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
		{
			if (parent != null)
			{
				GetParent().AddChild(this, 0);
			}
			OnCreated(sclMng, parent, xelement);
		}
		/// <summary>
		/// Uses the parent's manager, falling back to elementMng; returns null when neither exists.
		/// </summary>
		public static ConfLNs CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confLNss = null, bool createXElement = false, ConfLNs reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
		{
			ConfLNs newItem = null;
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if (sclMng != null)
			{
				SclAttributeDefinition sclAttr = null;
				var attributes = new List<SclAttributeDefinition>();
				if (attributes != null)
				{
				// Both definitions must be created non-null, the second inside the check of the
				// first, before the object is constructed; otherwise null is returned.
				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_fixLnInst, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_fixPrefix, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);
					newItem = new ConfLNs(sclMng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
					if (newItem != null)
					{
						if (confLNss != null)
						{
							if (reference != null)
							{
								// Example: in [A] with reference A at index 0, After inserts at 1
								// and Before at 0. When the reference is absent, the item is not
								// listed; with no reference, After appends, Before prepends, and
								// other values skip placement.
								var positionRef = confLNss.IndexOf(reference);
								if (positionRef != -1)
								{
									if (positionReference == SclPosition.After)
									{
										positionRef++;
									}
									confLNss.Insert(positionRef, newItem);
								}
							}
							else
							{
								if (positionReference == SclPosition.After)
								{
									confLNss.Add(newItem);
								}
								else if (positionReference == SclPosition.Before)
								{
									confLNss.Insert(0, newItem);
								}
							}
						}
					}}}
				}
			}
			return newItem;
		}
		/// <summary>
		/// A null parentElement returns null; otherwise the namespaced children are wrapped in
		/// document order into a list declared on parentItem, which must not be null.
		/// </summary>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
			List<SclElement> list = null;
			if (parentElement != null)
			{
				var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfLNs);
				list = new List<SclElement>();
				parentItem.DeclareElement(SclDef.SCL_E_ConfLNs, list, false, true);
				foreach (var node in nodes)
				{
					CreateAndAddToList(parentItem, node, list, false, null, SclPosition.After, null, null);
				}
			}
			return list;
		}
	}
}
