namespace SclMng.Core
{
	using System.Collections.Generic;
	using System.Xml.Linq;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// Wraps one ConnectedAP XML element and keeps a typed list per child element kind; these lists
	/// are filled only by CreateAndAddToList, so an instance built directly through the constructor
	/// leaves them null until then.
	/// </summary>
	public class  ConnectedAP : SclElement
	{
		#region Children lists
		private List<SclElement> Texts;
		private List<SclElement> Privates;
		private List<SclElement> Addresss;
		private List<SclElement> GSEs;
		private List<SclElement> SMVs;
		private List<SclElement> PhysConns;
		#endregion

		#region Algorithms
		/// <summary>
		/// Resolved by BuildExtension from iedName and apName; stays null when no matching access
		/// point is found or when the lookup throws.
		/// </summary>
		private AccessPoint LinkedAccessPoint;  

		// Return LinkedAccessPoint
		public AccessPoint GetAccessPoint()
		{
			return LinkedAccessPoint;
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Runs at the end of the constructor, before the factory loads the child lists, so no
		/// child element may be used here.
		/// </summary>
		public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
		{
			// Empty default LinkedAccessPoint (will be checked in BuildExtension())
			LinkedAccessPoint = null;
		}
		/// <summary>
		/// Looks up the AccessPoint with the same name as apName among all AccessPoint descendants
		/// of the IED named by iedName, then calls the base extension build.
		/// </summary>
		public override void BuildExtension()
		{
			// Reset first so that a rebuild after apName or iedName changes never keeps a link to
			// the old access point.
			LinkedAccessPoint = null;

			// Any failure along the lookup chain, for example a missing root, SCL or IED, is
			// swallowed and leaves the link null, so base.BuildExtension still runs.
			try
			{
				var apTable = GetRoot().GetSCL().GetIED(this.SclAiedName).GetSclElemDescendants(SclDef.SCL_E_AccessPoint);

				// The cast is applied to each item during iteration, so a descendant that is not
				// an AccessPoint throws InvalidCastException, which the empty catch absorbs.
				foreach (AccessPoint ap in apTable)
				{
					// Check if access point is valid
					if (ap.SclAname == this.SclAapName)
					{
						LinkedAccessPoint = ap;
						// When names repeat, the first match in descendant order wins.
						break;
					}
				}
			}
			catch
			{ }

			base.BuildExtension();
		}
		#endregion

		/// <summary>
		/// Order: the XML node is removed through the change set first, then the object-tree link
		/// on this element, then this element's own GSE list entry.
		/// </summary>
		public void DeleteGSE(GSE gse)
		{
			// The change-set value and number come from this element, so the removal is recorded
			// with this element's change set.
			SclOperation.ERemove(gse.GetXElement(), GetSclChangeSetValue(), GetSclChangeSetNo());

			// Remove child
			RemoveChild(gse);

			// Remove from gse list
			GSEs.Remove(gse);
		}
		public string GetValue()
		{
			return GetXElement().Value;
		}
		public void SetValue(string s)
		{
			SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
		}

		#region Attributes
		/// <summary>
		// Attribute apName: scl.extended.type name
		/// </summary>
		public string SclAapName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_apName);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_apName, value);
            }
        }

		/// <summary>
		// Attribute desc: scl.extended.description
		/// </summary>
		public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
            }
        }

		/// <summary>
		// Attribute iedName: scl.extended.name
		/// </summary>
		public string SclAiedName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_iedName);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_iedName, value);
            }
        }

		/// <summary>
		// Attribute redProt: scl.extended.redundacyProtocol
		/// </summary>
		public string SclAredProt
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_redProt);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_redProt, value);
            }
        }
		#endregion

		#region Get Parents

		/// <summary>
		/// Get the parent SubNetwork
		/// </summary>
		/// <returns></returns>
		public SubNetwork GetSubNetwork()
		{
			// Returns null when the parent is not a SubNetwork; the cast never throws.
			return GetParent() as SubNetwork;
		}

		#endregion Get Parents

		#region Add, Remove Childs

		/// <summary>
		/// Create a Text and add it to Texts list, register the element named text
		/// </summary>
		/// <returns >Text</returns>
		public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a Text
		/// </summary>
		/// <param name="text">Text to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveText(Text text)
		{
			// List.Remove returns false and does nothing when the item is absent, so the XML
			// removal below still runs.
			Texts.Remove(text);
			SclElement parent = GetParent();
			return RemoveChild(text); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a Private and add it to Privates list, register the element named private
		/// </summary>
		/// <returns >Private</returns>
		public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a Private
		/// </summary>
		/// <param name="private">Private to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemovePrivate(Private @private)
		{
			Privates.Remove(@private);
			SclElement parent = GetParent();
			return RemoveChild(@private); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a Address and add it to Addresss list, register the element named address
		/// </summary>
		/// <returns >Address</returns>
		public Address AddAddress(XElement node, Address reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return Address.CreateAndAddToList(this, node, Addresss, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a Address
		/// </summary>
		/// <param name="address">Address to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveAddress(Address address)
		{
			Addresss.Remove(address);
			SclElement parent = GetParent();
			return RemoveChild(address); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a GSE and add it to GSEs list, register the element named gSE
		/// </summary>
		/// <returns >GSE</returns>
		public GSE AddGSE(XElement node, GSE reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return GSE.CreateAndAddToList(this, node, GSEs, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a GSE
		/// </summary>
		/// <param name="gSE">GSE to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveGSE(GSE gSE)
		{
			GSEs.Remove(gSE);
			SclElement parent = GetParent();
			return RemoveChild(gSE); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a SMV and add it to SMVs list, register the element named sMV
		/// </summary>
		/// <returns >SMV</returns>
		public SMV AddSMV(XElement node, SMV reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return SMV.CreateAndAddToList(this, node, SMVs, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a SMV
		/// </summary>
		/// <param name="sMV">SMV to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveSMV(SMV sMV)
		{
			SMVs.Remove(sMV);
			SclElement parent = GetParent();
			return RemoveChild(sMV); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a PhysConn and add it to PhysConns list, register the element named physConn
		/// </summary>
		/// <returns >PhysConn</returns>
		public PhysConn AddPhysConn(XElement node, PhysConn reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return PhysConn.CreateAndAddToList(this, node, PhysConns, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a PhysConn
		/// </summary>
		/// <param name="physConn">PhysConn to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemovePhysConn(PhysConn physConn)
		{
			PhysConns.Remove(physConn);
			SclElement parent = GetParent();
			return RemoveChild(physConn); // remove the 'real' node of XML definition
		}
		#endregion


		#region Get One Child
                /// <summary>
                /// Returns null both when there is no Text and when there is more than one, so a
                /// caller cannot tell those cases apart by the return value alone.
                /// </summary>
                public Text GetText()
                {
					Text result = null;
					if (Texts.Count == 1)
						result = Texts.First() as Text;
					return result;                       
                }
		#endregion

		#region Get Many Childs
		/// <summary>
		/// Builds a fresh snapshot, so later adds or removes on this element do not change a
		/// collection already returned.
		/// </summary>
		public System.Collections.ObjectModel.ReadOnlyCollection<Private> GetPrivates()
		{
		    List<Private> result = new List<Private>();
		    
		    foreach(SclElement elem in Privates)
		        result.Add(elem as Private);
		    return result.AsReadOnly();
		}
                /// <summary>
                /// Same rule as GetText: a value comes back only when exactly one Address child
                /// exists; zero or several give null.
                /// </summary>
                public Address GetAddress()
                {
					Address result = null;
					if (Addresss.Count == 1)
						result = Addresss.First() as Address;
					return result;                       
                }
		public System.Collections.ObjectModel.ReadOnlyCollection<GSE> GetGSEs()
		{
		    List<GSE> result = new List<GSE>();
		    
		    foreach(SclElement elem in GSEs)
		        result.Add(elem as GSE);
		    return result.AsReadOnly();
		}
		public System.Collections.ObjectModel.ReadOnlyCollection<SMV> GetSMVs()
		{
		    List<SMV> result = new List<SMV>();
		    
		    foreach(SclElement elem in SMVs)
		        result.Add(elem as SMV);
		    return result.AsReadOnly();
		}
		public System.Collections.ObjectModel.ReadOnlyCollection<PhysConn> GetPhysConns()
		{
		    List<PhysConn> result = new List<PhysConn>();
		    
		    foreach(SclElement elem in PhysConns)
		        result.Add(elem as PhysConn);
		    return result.AsReadOnly();
		}
		#endregion

		#region Duplicate

		/// <summary>
		/// Create a duplicate of the current ConnectedAP and add it to the list where ConnectedAP is declared in the definition
		/// </summary>
		public ConnectedAP Duplicate(SclElement sclElement = null, ConnectedAP reference = null, SclPosition positionReference = SclPosition.After)
		{ 
			ConnectedAP result = null;
			// An explicit sclElement chooses which registered list the copy joins; the new
			// element is created under that same element.
			SclElement nodeParent = sclElement == null ? GetParent() : sclElement;
			if (nodeParent != null)
			{
				// Returns null when the parent never registered a ConnectedAP list, meaning
				// LoadAndCreateList was not run for it.
				List<SclElement> list = nodeParent.GetList(SclDef.SCL_E_ConnectedAP);
				if (list != null)
				{
					// copy the xml node
					XElement newXNode = new XElement(this.GetXElement());
					if (newXNode != null)
						result = CreateAndAddToList(nodeParent, newXNode, list, true, reference, positionReference);
				}
			}
			return result;
		}
		#endregion
		#region Constructor
		/// <summary>
		/// Create an instance of ConnectedAP using a XElement 'ConnectedAP', create all his childs, attributes and values
		/// </summary>
		/// <param name="sclMng"}>Element manager to used</param>
		/// <param name="parent"}>SclElement parent of this SclElement</param>
		/// <param name="xelement"}>XLement to used for define this SclElement. If null, the node is created using dictionnary loaded</param>
		/// <param name="attributes"}>Attributes of this SclElement retreive (for constructor create new node)</param>
		/// <param name="createXElement"}>True if Xelement has to be created</param>
		/// <param name="referenceNoTyped"}>Reference element if position is relative (After/Before)</param>
	    /// <param name="positionReference"}>Position in list of childs of the SclElement parent (start, middle, end)</param>
		public ConnectedAP(SclElementMng sclMng, SclElement parent, System.Xml.Linq.XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConnectedAP reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null )
            : base (sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
			// The parent is registered before OnCreated runs, so any override may already navigate
			// upward.
			if (parent != null)
				GetParent().AddChild(this);
            OnCreated(sclMng, parent, xelement);
        } 
		#endregion Constructor

		#region Factory
		/// <summary>
		/// Returns null when neither the parent nor elementMng supplies a manager. Every attribute
		/// definition is marked with true here, including those whose comments say optional.
		/// </summary>
		public static ConnectedAP CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node, List<SclElement> connectedAPs = null, bool createXElement = false, ConnectedAP reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
			// Check if element manager is defined
			ConnectedAP connectedAP = null; // if not defined, uses the default element manager
			SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
			if (mng != null)
			{
				// Create Attributes
				SclAttributeDefinition attr = null;
				List<SclAttributeDefinition> attributes = new List<SclAttributeDefinition>();
				if (attributes != null)
				{
					//  apName of type 'scl.extended.type' is optional
					attr = SclAttributeDefinition.Create(SclDef.SCL_A_apName, true, null);
					if (attr != null)
					{
						attributes.Add(attr);
						//  desc of type 'scl.extended.description' is optional
						attr = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
						if (attr != null)
						{
							attributes.Add(attr);
							//  iedName of type 'scl.extended.name' is required
							attr = SclAttributeDefinition.Create(SclDef.SCL_A_iedName, true, null);
							if (attr != null)
							{
								attributes.Add(attr);
								//  redProt of type 'scl.extended.redundacyProtocol' is optional
								attr = SclAttributeDefinition.Create(SclDef.SCL_A_redProt, true, null);
								if (attr != null)
								{
									attributes.Add(attr);

									// Create ConnectedAP instance
									connectedAP = new ConnectedAP(mng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
									if (connectedAP != null)
									{
										// Insert node in list
										if (connectedAPs != null)
										{
											// When a reference is given but not found in the list,
											// the element is still created and attached to the
											// parent but stays out of this list.
											if (reference != null)
											{
												int index = connectedAPs.IndexOf(reference);
												if (index != -1)
												{
													// Example: with the reference at index 2, After
													// inserts at 3; any other position inserts at 2,
													// placing the element before the reference.
													if (positionReference == SclPosition.After)
														index++;
													connectedAPs.Insert(index, connectedAP);
												}
											}
											else
											{
												// With no reference, a position other than After or
												// Beginning leaves the element out of the list.
												if (positionReference == SclPosition.After)
													connectedAPs.Add(connectedAP);
												else if (positionReference == SclPosition.Beginning)
													connectedAPs.Insert(0, connectedAP);
											}
										}



										{
											// Load all components of 'Texts' list if exist
											connectedAP.Texts = Text.LoadAndCreateList(node, connectedAP);

											// Load all components of 'Privates' list if exist
											connectedAP.Privates = Private.LoadAndCreateList(node, connectedAP);

											// Load all components of 'Addresss' list if exist
											connectedAP.Addresss = Address.LoadAndCreateList(node, connectedAP);

											// Load all components of 'GSEs' list if exist
											connectedAP.GSEs = GSE.LoadAndCreateList(node, connectedAP);

											// Load all components of 'SMVs' list if exist
											connectedAP.SMVs = SMV.LoadAndCreateList(node, connectedAP);

											// Load all components of 'PhysConns' list if exist
											connectedAP.PhysConns = PhysConn.LoadAndCreateList(node, connectedAP);

										}

									}
								}
							}
						}
					}
				}
			}
            return connectedAP;
        }

		/// <summary>
		/// Returns null only when parentElement is null. Otherwise the list is registered even when
		/// empty, so Duplicate can later find it through GetList.
		/// </summary>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> connectedAPs = null;
            if (parentElement != null)                                 
            {
                // Only direct children in the SCL namespace are matched; unqualified or nested
                // ConnectedAP elements are ignored.
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConnectedAP);
                connectedAPs = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_ConnectedAP, connectedAPs); // As an element list is created, register them

                foreach (var item in nodes)
                {
                    // false here reuses the existing XML node instead of creating a new one.
                    CreateAndAddToList(parentItem, item, connectedAPs, false);
                }
            }
            return connectedAPs;
        }//  end node by node creation
        #endregion
		}

}
