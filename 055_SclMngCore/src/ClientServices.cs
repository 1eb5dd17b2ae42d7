/*
 * Wraps a ClientServices XML element as an SclElement, exposing fourteen attributes as string
 * properties and keeping its own list of TimeSyncProt children. LoadAndCreateList wraps the
 * matching children of a parent element into a list declared on the parent wrapper. Each wrapper
 * is created in CreateAndAddToList: the manager is resolved, attribute definitions are built, the
 * constructor registers the object with its parent, the object is placed in the list, and only
 * then is the TimeSyncProt list loaded from the same XML node. AddTimeSyncProt, RemoveTimeSyncProt
 * and GetTimeSyncProt all work on that list, so they depend on the object having been made through
 * CreateAndAddToList.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
	public class ClientServices : SclElement
	{
		/// <summary>
		/// Assigned only in CreateAndAddToList from TimeSyncProt.LoadAndCreateList; it stays null
		/// for an instance built directly through the constructor, or when that call returns null.
		/// </summary>
		List<SclElement> TimeSyncProts;
		/// <summary>
		/// Returns the concatenated descendant text, which includes text inside any TimeSyncProt
		/// children.
		/// </summary>
		public string GetValue()
		{
			return GetXElement().Value;
		}
		public void SetValue(string s)
		{
			SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
		}
		public string SclAbufReport
		{
			get { return GetAttribute(SclDef.SCL_A_bufReport); }
			set { SetAttribute(SclDef.SCL_A_bufReport, value); }
		}
		public string SclAgoose
		{
			get { return GetAttribute(SclDef.SCL_A_goose); }
			set { SetAttribute(SclDef.SCL_A_goose, value); }
		}
		public string SclAgsse
		{
			get { return GetAttribute(SclDef.SCL_A_gsse); }
			set { SetAttribute(SclDef.SCL_A_gsse, value); }
		}
		public string SclAmaxAttributes
		{
			get { return GetAttribute(SclDef.SCL_A_maxAttributes); }
			set { SetAttribute(SclDef.SCL_A_maxAttributes, value); }
		}
		public string SclAmaxGOOSE
		{
			get { return GetAttribute(SclDef.SCL_A_maxGOOSE); }
			set { SetAttribute(SclDef.SCL_A_maxGOOSE, value); }
		}
		public string SclAmaxReports
		{
			get { return GetAttribute(SclDef.SCL_A_maxReports); }
			set { SetAttribute(SclDef.SCL_A_maxReports, value); }
		}
		public string SclAmaxSMV
		{
			get { return GetAttribute(SclDef.SCL_A_maxSMV); }
			set { SetAttribute(SclDef.SCL_A_maxSMV, value); }
		}
		public string SclAnoIctBinding
		{
			get { return GetAttribute(SclDef.SCL_A_noIctBinding); }
			set { SetAttribute(SclDef.SCL_A_noIctBinding, value); }
		}
		public string SclAreadLog
		{
			get { return GetAttribute(SclDef.SCL_A_readLog); }
			set { SetAttribute(SclDef.SCL_A_readLog, value); }
		}
		public string SclArGOOSE
		{
			get { return GetAttribute(SclDef.SCL_A_rGOOSE); }
			set { SetAttribute(SclDef.SCL_A_rGOOSE, value); }
		}
		public string SclArSV
		{
			get { return GetAttribute(SclDef.SCL_A_rSV); }
			set { SetAttribute(SclDef.SCL_A_rSV, value); }
		}
		public string SclAsupportsLdName
		{
			get { return GetAttribute(SclDef.SCL_A_supportsLdName); }
			set { SetAttribute(SclDef.SCL_A_supportsLdName, value); }
		}
		public string SclAsv
		{
			get { return GetAttribute(SclDef.SCL_A_sv); }
			set { SetAttribute(SclDef.SCL_A_sv, value); }
		}
		public string SclAunbufReport
		{
			get { return GetAttribute(SclDef.SCL_A_unbufReport); }
			set { SetAttribute(SclDef.SCL_A_unbufReport, value); }
		}
		public Services GetServices()
		{
			return GetParent() as Services;
		}
		/// <summary>
		/// Builds the TimeSyncProt wrapper against this object's list, with createXElement set to
		/// true. Placement follows the same reference and position rules as the CreateAndAddToList
		/// methods.
		/// </summary>
		public TimeSyncProt AddTimeSyncProt(XElement node, TimeSyncProt reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return TimeSyncProt.CreateAndAddToList(this, node, TimeSyncProts, true, reference, positionReference, null, referenceNoTyped);
		}
		/// <summary>
		/// Removes the wrapper from the TimeSyncProt list first, then detaches it as a child and
		/// returns the XElement that RemoveChild gives back.
		/// </summary>
		public XElement RemoveTimeSyncProt(TimeSyncProt timeSyncProt)
		{
			TimeSyncProts.Remove(timeSyncProt);
			var parent = GetParent();
			return RemoveChild(timeSyncProt);
		}
		/// <summary>
		/// Yields an element only when the list holds exactly one entry; with zero, or with two or
		/// more, it returns null.
		/// </summary>
		public TimeSyncProt GetTimeSyncProt()
		{
			TimeSyncProt element = null;
			if (TimeSyncProts.Count==1)
			{
				element = TimeSyncProts.First() as TimeSyncProt;
			}
			return element;
		}
		/// <summary>
		/// Deep-copies the XML, including any TimeSyncProt children, so CreateAndAddToList also
		/// rebuilds the TimeSyncProt wrappers for the copy. Returns null when there is no parent or
		/// no declared ClientServices list.
		/// </summary>
		public ClientServices Duplicate(SclElement sclElement = null, ClientServices reference = null, SclPosition positionReference = SclPosition.After)
		{
			ClientServices newElement = null;
			var parent = (sclElement == null) ? GetParent() : sclElement;
			if (parent != null)
			{
				var list = parent.GetList(SclDef.SCL_E_ClientServices);
				if (list != null)
				{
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
		/// The typed reference is preferred over referenceNoTyped. The object registers with a
		/// non-null parent via AddChild(this, 0) before OnCreated runs.
		/// </summary>
		public ClientServices(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ClientServices reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
		{
			if (parent != null)
			{
				GetParent().AddChild(this, 0);
			}
			OnCreated(sclMng, parent, xelement);
		}
		/// <summary>
		/// The manager comes from parent, or from elementMng when parent is null; with no manager,
		/// null is returned and nothing is created.
		/// </summary>
		public static ClientServices CreateAndAddToList(SclElement parent, XElement node, List<SclElement> clientServicess = null, bool createXElement = false, ClientServices reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
		{
			ClientServices newItem = null;
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if (sclMng != null)
			{
				SclAttributeDefinition sclAttr = null;
				var attributes = new List<SclAttributeDefinition>();
				if (attributes != null)
				{
				// Fourteen nested null checks: each SclAttributeDefinition.Create must return
				// non-null before the next one. Construction, list placement and TimeSyncProt
				// loading all happen only when every definition was created.
				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_bufReport, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_goose, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_gsse, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_maxAttributes, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_maxGOOSE, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_maxReports, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_maxSMV, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_noIctBinding, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_readLog, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_rGOOSE, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_rSV, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_supportsLdName, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_sv, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);				sclAttr = SclAttributeDefinition.Create(SclDef.SCL_A_unbufReport, true);                if (sclAttr != null)                {                    attributes.Add(sclAttr);
					newItem = new ClientServices(sclMng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
					if (newItem != null)
					{
						if (clientServicess != null)
						{
							if (reference != null)
							{
								// Example: in [X, Y, Z] with reference Z at index 2, After inserts
								// at 3, which is the end, and Before at 2. A reference that is not
								// in the list leaves the item unlisted, though it is already a
								// child of parent.
								var positionRef = clientServicess.IndexOf(reference);
								if (positionRef != -1)
								{
									if (positionReference == SclPosition.After)
									{
										positionRef++;
									}
									clientServicess.Insert(positionRef, newItem);
								}
							}
							else
							{
								if (positionReference == SclPosition.After)
								{
									clientServicess.Add(newItem);
								}
								else if (positionReference == SclPosition.Before)
								{
									clientServicess.Insert(0, newItem);
								}
							}
						}
						// Runs after placement, whether or not the item went into the list. It
						// reads the TimeSyncProt children of node with the new object as their
						// parent, so a null node leaves the field null.
						newItem.TimeSyncProts = TimeSyncProt.LoadAndCreateList(node, newItem);
					}}}}}}}}}}}}}}}
				}
			}
			return newItem;
		}
		/// <summary>
		/// Returns null only for a null parentElement; otherwise the list is declared on
		/// parentItem, which must be non-null, and filled in document order.
		/// </summary>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
			List<SclElement> list = null;
			if (parentElement != null)
			{
				var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ClientServices);
				list = new List<SclElement>();
				// Declared under the element name that Duplicate later looks up through GetList.
				parentItem.DeclareElement(SclDef.SCL_E_ClientServices, list, false, true);
				foreach (var node in nodes)
				{
					CreateAndAddToList(parentItem, node, list, false, null, SclPosition.After, null, null);
				}
			}
			return list;
		}
	}
}
