namespace SclMng.Core
{
	using System.Collections.Generic;
	using System.Xml.Linq;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// Wraps one DA XML element and keeps a typed list per child element kind; these lists are
	/// filled only by CreateAndAddToList, so an instance built directly through the constructor
	/// leaves them null until then.
	/// </summary>
	public class  DA : SclElement
	{
		#region Children lists
		private List<SclElement> Texts;
		private List<SclElement> Privates;
		private List<SclElement> Vals;
		private List<SclElement> ProtNss;
		#endregion

        #region Overrides
        /// <summary>
        /// Intentionally empty; it runs before the child lists are loaded.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
		{
		}
        /// <summary>
        /// Links this attribute to its type definition in both directions: the DAType for Struct,
        /// the EnumType for Enum. Other basic types get no link.
        /// </summary>
        public override void BuildExtension()
        {

            // The comparison is ordinal and case-sensitive, so a bType such as "struct" gets no
            // link.
            if (SclAbType == "Struct")
            {
                // When several DATypes share the id, Find returns the first one. A missing id
                // leaves the element unlinked without error.
                DAType sdoType = SCL.GetDataTypeTemplates().GetDATypes().ToList().Find(id => id.SclAid == SclAtype);
                if (sdoType != null)
                    AddOrUpdateLinkAndReverse(sdoType);
            }
            else if (SclAbType == "Enum")
            {
                // Same lookup rule as the Struct branch, applied to EnumType ids.
                EnumType enumType = SCL.GetDataTypeTemplates().GetEnumTypes().ToList().Find(id => id.SclAid == SclAtype);
                if (enumType != null)
                    AddOrUpdateLinkAndReverse(enumType);
            }
            
            // The base build runs after the links are set, so base logic can already see them.
            base.BuildExtension();
        }
        #endregion

        #region Get Link
        /// <summary>
        /// Returns null when no DAType link exists, for example when bType is not Struct or the
        /// type id matched nothing.
        /// </summary>
        public DAType GetLinkedDAType()
        {
            return GetSclElemLink(SclDef.SCL_E_DAType) as DAType;
        }
        public EnumType GetLinkedEnumType()
        {
            return GetSclElemLink(SclDef.SCL_E_EnumType) as EnumType;
        }
        #endregion

        public string GetValue()
		{
			return GetXElement().Value;
		}
		/// <summary>
		/// The change is recorded with this element's change set value and number.
		/// </summary>
		public void SetValue(string s)
		{
			SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
		}

		#region Attributes
		/// <summary>
		// Attribute bType: scl.dataTypesAndValues.basicTypeEnum
		/// </summary>
		public string SclAbType
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_bType);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_bType, value);
            }
        }

		/// <summary>
		// Attribute count: scl.dataTypesAndValues.SubrangeCount
		/// </summary>
		public string SclAcount
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_count);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_count, value);
            }
        }

		/// <summary>
		// Attribute dchg: scl.dataTypesAndValues.dchg
		/// </summary>
		public string SclAdchg
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_dchg);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_dchg, value);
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
		// Attribute dupd: scl.dataTypesAndValues.dupd
		/// </summary>
		public string SclAdupd
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_dupd);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_dupd, value);
            }
        }

		/// <summary>
		// Attribute fc: scl.dataTypesAndValues.FCEnum
		/// </summary>
		public string SclAfc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_fc);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_fc, value);
            }
        }

		/// <summary>
		// Attribute name: scl.dataTypesAndValues.Lname
		/// </summary>
		public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_name, value);
            }
        }

		/// <summary>
		// Attribute qchg: scl.dataTypesAndValues.qchg
		/// </summary>
		public string SclAqchg
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_qchg);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_qchg, value);
            }
        }

        /// <summary>
        // Attribute sAddr: scl.extended.smvaddr
        /// </summary>
        public string SclAsAddr
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_sAddr);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_sAddr, value);
            }
        }

        /// <summary>
        // Attribute type: scl.dataTypesAndValues.type
        /// </summary>
        public string SclAtype
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_type);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_type, value);
            }
        }

		/// <summary>
		// Attribute valImport: scl.dataTypesAndValues.BOOLEAN
		/// </summary>
		public string SclAvalImport
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valImport);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_valImport, value);
            }
        }

		/// <summary>
		// Attribute valKind: scl.dataTypesAndValues.valKindEnum
		/// </summary>
		public string SclAvalKind
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valKind);
            }                
            set
            {
                SetAttribute(SclDef.SCL_A_valKind, value);
            }
        }
		#endregion

		#region Get Parents

		/// <summary>
		/// Get the parent DOType
		/// </summary>
		/// <returns></returns>
		public DOType GetDOType()
		{
			// Returns null when the parent is not a DOType; the cast never throws.
			return GetParent() as DOType;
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
			// An absent item is ignored by List.Remove, and the XML removal below still runs.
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
		/// Create a Val and add it to Vals list, register the element named val
		/// </summary>
		/// <returns >Val</returns>
		public Val AddVal(XElement node, Val reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return Val.CreateAndAddToList(this, node, Vals, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a Val
		/// </summary>
		/// <param name="val">Val to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveVal(Val val)
		{
			Vals.Remove(val);
			SclElement parent = GetParent();
			return RemoveChild(val); // remove the 'real' node of XML definition
		}
		/// <summary>
		/// Create a ProtNs and add it to ProtNss list, register the element named protNs
		/// </summary>
		/// <returns >ProtNs</returns>
		public ProtNs AddProtNs(XElement node, ProtNs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		{
			return ProtNs.CreateAndAddToList(this, node, ProtNss, true, reference, positionReference, null, referenceNoTyped);
		}

		/// <summary>
		/// Remove a ProtNs
		/// </summary>
		/// <param name="protNs">ProtNs to be removed</param>
		/// <returns name="oldxn">Element removed</returns>
		public XElement RemoveProtNs(ProtNs protNs)
		{
			ProtNss.Remove(protNs);
			SclElement parent = GetParent();
			return RemoveChild(protNs); // remove the 'real' node of XML definition
		}
		#endregion


		#region Get One Child
                /// <summary>
                /// Returns null both for no Text and for several, so a null result does not show
                /// which case occurred.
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
		public System.Collections.ObjectModel.ReadOnlyCollection<Private> GetPrivates()
		{
		    List<Private> result = new List<Private>();
		    
		    foreach(SclElement elem in Privates)
		        result.Add(elem as Private);
		    return result.AsReadOnly();
		}
		/// <summary>
		/// Builds a fresh snapshot each call; later edits to the Vals list do not change a
		/// collection already returned.
		/// </summary>
		public System.Collections.ObjectModel.ReadOnlyCollection<Val> GetVals()
		{
		    List<Val> result = new List<Val>();
		    
		    foreach(SclElement elem in Vals)
		        result.Add(elem as Val);
		    return result.AsReadOnly();
		}
		public System.Collections.ObjectModel.ReadOnlyCollection<ProtNs> GetProtNss()
		{
		    List<ProtNs> result = new List<ProtNs>();
		    
		    foreach(SclElement elem in ProtNss)
		        result.Add(elem as ProtNs);
		    return result.AsReadOnly();
		}
		#endregion

		#region Duplicate

		/// <summary>
		/// Create a duplicate of the current DA and add it to the list where DA is declared in the definition
		/// </summary>
		public DA Duplicate(SclElement sclElement = null, DA reference = null, SclPosition positionReference = SclPosition.After)
		{ 
			DA result = null;
			// An explicit sclElement chooses which registered list the copy joins; the copy is
			// parented to that same element.
			SclElement nodeParent = sclElement == null ? GetParent() : sclElement;
			if (nodeParent != null)
			{
				// Returns null when the parent never registered a DA list.
				List<SclElement> list = nodeParent.GetList(SclDef.SCL_E_DA);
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
		/// Create an instance of DA using a XElement 'DA', create all his childs, attributes and values
		/// </summary>
		/// <param name="sclMng"}>Element manager to used</param>
		/// <param name="parent"}>SclElement parent of this SclElement</param>
		/// <param name="xelement"}>XLement to used for define this SclElement. If null, the node is created using dictionnary loaded</param>
		/// <param name="attributes"}>Attributes of this SclElement retreive (for constructor create new node)</param>
		/// <param name="createXElement"}>True if Xelement has to be created</param>
		/// <param name="referenceNoTyped"}>Reference element if position is relative (After/Before)</param>
	    /// <param name="positionReference"}>Position in list of childs of the SclElement parent (start, middle, end)</param>
		public DA(SclElementMng sclMng, SclElement parent, System.Xml.Linq.XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DA reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null )
            : base (sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
			// Registered with the parent before OnCreated runs.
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
		public static DA CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node, List<SclElement> dAs = null, bool createXElement = false, DA reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
			// Check if element manager is defined
			DA dA = null; // if not defined, uses the default element manager
			SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
			if (mng != null)
			{
				// Create Attributes
				SclAttributeDefinition attr = null;
				List<SclAttributeDefinition> attributes = new List<SclAttributeDefinition>();
				if (attributes != null)
				{
					//  bType of type 'scl.dataTypesAndValues.basicTypeEnum' is required
					attr = SclAttributeDefinition.Create(SclDef.SCL_A_bType, true, null);
					if (attr != null)
					{
						attributes.Add(attr);
						//  count of type 'scl.dataTypesAndValues.SubrangeCount' is optional
						attr = SclAttributeDefinition.Create(SclDef.SCL_A_count, true, null);
						if (attr != null)
						{
							attributes.Add(attr);
							//  dchg of type 'scl.dataTypesAndValues.dchg' is optional
							attr = SclAttributeDefinition.Create(SclDef.SCL_A_dchg, true, null);
							if (attr != null)
							{
								attributes.Add(attr);
								//  desc of type 'scl.extended.description' is optional
								attr = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
								if (attr != null)
								{
									attributes.Add(attr);
									//  dupd of type 'scl.dataTypesAndValues.dupd' is optional
									attr = SclAttributeDefinition.Create(SclDef.SCL_A_dupd, true, null);
									if (attr != null)
									{
										attributes.Add(attr);
										//  fc of type 'scl.dataTypesAndValues.FCEnum' is required
										attr = SclAttributeDefinition.Create(SclDef.SCL_A_fc, true, null);
										if (attr != null)
										{
											attributes.Add(attr);
											//  name of type 'scl.dataTypesAndValues.Lname' is required
											attr = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);
											if (attr != null)
											{
												attributes.Add(attr);
												//  qchg of type 'scl.dataTypesAndValues.qchg' is optional
												attr = SclAttributeDefinition.Create(SclDef.SCL_A_qchg, true, null);
												if (attr != null)
												{
													attributes.Add(attr);
													//  sAddr of type 'scl.extended.smvaddr' is optional
													attr = SclAttributeDefinition.Create(SclDef.SCL_A_sAddr, true, null);
													if (attr != null)
													{
														attributes.Add(attr);
														//  type of type 'scl.dataTypesAndValues.type' is optional
														attr = SclAttributeDefinition.Create(SclDef.SCL_A_type, true, null);
														if (attr != null)
														{
															attributes.Add(attr);
															//  valImport of type 'scl.dataTypesAndValues.BOOLEAN' is optional
															attr = SclAttributeDefinition.Create(SclDef.SCL_A_valImport, true, null);
															if (attr != null)
															{
																attributes.Add(attr);
																//  valKind of type 'scl.dataTypesAndValues.valKindEnum' is optional
																attr = SclAttributeDefinition.Create(SclDef.SCL_A_valKind, true, null);
																if (attr != null)
																{
																	attributes.Add(attr);

																	// Create DA instance
																	dA = new DA(mng, parent, node, attributes, createXElement, reference, positionReference, referenceNoTyped);
																	if (dA != null)
																	{
																		// Insert node in list
																		if (dAs != null)
																		{
																			// A reference that is not in the list leaves the new
																			// DA attached to its parent but outside this list.
																			if (reference != null)
																			{
																				int index = dAs.IndexOf(reference);
																				if (index != -1)
																				{
																					// Example: with the reference at index 0, After
																					// inserts at 1; any other position inserts at 0,
																					// before the reference.
																					if (positionReference == SclPosition.After)
																						index++;
																					dAs.Insert(index, dA);
																				}
																			}
																			else
																			{
																				// With no reference, a position other than After or
																				// Beginning creates the DA but leaves it out of the
																				// list.
																				if (positionReference == SclPosition.After)
																					dAs.Add(dA);
																				else if (positionReference == SclPosition.Beginning)
																					dAs.Insert(0, dA);
																			}
																		}



																		{
																			// Load all components of 'Texts' list if exist
																			dA.Texts = Text.LoadAndCreateList(node, dA);

																			// Load all components of 'Privates' list if exist
																			dA.Privates = Private.LoadAndCreateList(node, dA);

																			// Load all components of 'Vals' list if exist
																			dA.Vals = Val.LoadAndCreateList(node, dA);

																			// Load all components of 'ProtNss' list if exist
																			dA.ProtNss = ProtNs.LoadAndCreateList(node, dA);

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
							}
						}
					}
				}
			}
            return dA;
        }

		/// <summary>
		/// Returns null only for a null parentElement; an empty list is still declared so Duplicate
		/// can find it later.
		/// </summary>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> dAs = null;
            if (parentElement != null)                                 
            {
                // Matches only direct DA children in the SCL namespace.
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DA);
                dAs = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_DA, dAs); // As an element list is created, register them

                foreach (var item in nodes)
                {
                    CreateAndAddToList(parentItem, item, dAs, false);
                }
            }
            return dAs;
        }//  end node by node creation
        #endregion
	}

}
