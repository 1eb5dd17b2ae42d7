using System;
using System.Collections.Generic;
using System.Xml.Linq;
using System.IO;
using System.Collections;

namespace SclMng.Core
{
    /// <summary>
	/// Class representing a Hitem: &lt;<c>Hitem</c>>
	/// </summary>
	/// Definition of the scl element: Hitem.
	/// <example>
    /// Notice that &lt;Hitem> is included in &lt;History>.
	/// <para>XSD fragment:
	/// </para>
	/// <code>
	/// <![CDATA[
	///                     <xs:element name="Hitem">
	///                      <xs:complexType>
	///                       <xs:attribute name="version" type="xs:string" use="required"/>
	///                       <xs:attribute name="revision" type="xs:string" use="required"/>
	///                       <xs:attribute name="when" type="xs:string" use="required"/>
	///                       <xs:attribute name="who" type="xs:string" use="optional"/>
	///                       <xs:attribute name="what" type="xs:string" use="optional"/>
	///                       <xs:attribute name="why" type="xs:string" use="optional"/>
	///                      </xs:complexType>
	///                     </xs:element>
	/// ]]>
	/// </code>
	/// <para/>
	/// </example>
	/// <remarks>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.History">History</see> at 1..N
    /// </para>
    /// </remarks>
    /// <seealso cref="SclMng.Core.History"/>
	public class Hitem : SclElement
	{
        #region GetValue and SetValue
        public string GetValue()
        {
            XElement xeValue = GetXElement();
            // Returns the concatenated text of the node; Hitem declares no child elements.
            return xeValue.Value;
        }
        public void SetValue(string s)
        {
            // Delegates to SclOperation.EChange with this element's change-set handlers.
            SclOperation.EChange(this.Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }
        #endregion

        #region Properties
        /// <summary>
		/// Get or set the revision.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclArevision"
		/// AType: "string"
		/// </remarks>
		public string SclArevision
		{
			get
			{
				// The revision attribute, which the XSD fragment marks as required.
				return GetAttribute(SclDef.SCL_A_revision);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_revision, value);
			}
		}
		
		/// <summary>
		/// Get or set the version.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAversion"
		/// AType: "string"
		/// </remarks>
		public string SclAversion
		{
			get
			{
				// The version attribute, which the XSD fragment marks as required.
				return GetAttribute(SclDef.SCL_A_version);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_version, value);
			}
		}
		
		/// <summary>
		/// Get or set the what.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAwhat"
		/// AType: "string"
		/// </remarks>
		public string SclAwhat
		{
			get
			{
				// The what attribute, which the XSD fragment marks as optional.
				return GetAttribute(SclDef.SCL_A_what);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_what, value);
			}
		}
		
		/// <summary>
		/// Get or set the when.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAwhen"
		/// AType: "string"
		/// </remarks>
		public string SclAwhen
		{
			get
			{
				// The when attribute, which the XSD declares as a required plain string, so no
				// date format is enforced.
				return GetAttribute(SclDef.SCL_A_when);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_when, value);
			}
		}
		
		/// <summary>
		/// Get or set the who.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAwho"
		/// AType: "string"
		/// </remarks>
		public string SclAwho
		{
			get
			{
				// The who attribute, which the XSD fragment marks as optional.
				return GetAttribute(SclDef.SCL_A_who);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_who, value);
			}
		}
		
		/// <summary>
		/// Get or set the why.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAwhy"
		/// AType: "string"
		/// </remarks>
		public string SclAwhy
		{
			get
			{
				// The why attribute, which the XSD fragment marks as optional.
				return GetAttribute(SclDef.SCL_A_why);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_why, value);
			}
		}
        #endregion			

        #region Parents
 
        /// <summary>
        /// Return the parent element as type <see cref="SclMng.Core.History">History</see>
		/// </summary>
		/// <remarks>
		/// </remarks>
		/// <seealso cref="SclMng.Core.History"/>
		public History GetHistory()
		{
			// Returns null when there is no parent or the parent is not a History.
			return GetParent() as History;
		}
        
        #endregion		
        
        #region Duplicate
         /// <summary>
        /// Duplicate this element.
        /// </summary>
        /// <remarks>
        /// </remarks>
        /// <returns>
        /// A new instance of a scl element of the same type.
        /// </returns>
        public Hitem Duplicate(SclElement sclElement = null, Hitem reference=null, SclPosition positionReference = SclPosition.After)
        {
            Hitem hitem = null;
            // Duplicates under the current parent unless another parent element is given.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
	        {
                // Without a declared Hitem list on the parent, nothing is copied and null is
                // returned.
                List<SclElement> sclElementss = parent.GetList(SclDef.SCL_E_Hitem);
                if (sclElementss != null)
                {
                    // Deep copy, so the duplicate starts with the same attribute values but
                    // separate XML.
                    XElement x = new XElement(this.GetXElement());
                    if (x != null)
                    {
                        hitem = CreateAndAddToList(parent, x, sclElementss, true, reference, positionReference);
                    }
                }
            }
            return hitem;
        }
        #endregion		

        #region Hitem constructor and create
        /// <summary>
        /// Create a new instance of: <see cref="SclMng.Core.Hitem"/>.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Hitem"
        /// </remarks>
        /// <returns>
        /// A new Hitem instance.
        /// </returns>
        public Hitem(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, Hitem reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
		{
    		// A parentless instance is not registered as a child, but OnCreated still runs.
    		if(parent != null)
			{
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
		}
		
		/// <summary>
        /// Create a Hitem instance and add it in a List of <see cref="SclMng.Core.SclElement">SclElement</see> collection, if exist.
        /// </summary>
		/// <remarks>
        /// </remarks>
        /// <seealso cref="SclMng.Core.SclElement"/>
        /// <returns>
        /// A new Hitem instance.
        /// </returns>
		public static Hitem CreateAndAddToList(SclElement parent, XElement node, List<SclElement> hitems=null, bool createXElement=false, Hitem reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng=null, SclElement referenceNoTyped=null)
        {
			Hitem hitem = null;
			// A parent's own manager takes precedence over elementMng.
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if(sclMng != null)
			{
				SclAttributeDefinition sclAttributeDefinition = null;
				List<SclAttributeDefinition> sclAttributeDefinitionList = new List<SclAttributeDefinition>();
    			if (sclAttributeDefinitionList != null)
			    {
					// Declares all six attributes in alphabetical order, each with true; if any
					// Create returns null, no Hitem is built.
					sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_revision, true);
					if (sclAttributeDefinition != null)
					{
						sclAttributeDefinitionList.Add(sclAttributeDefinition);
						sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_version, true);
						if (sclAttributeDefinition != null)
						{
							sclAttributeDefinitionList.Add(sclAttributeDefinition);
							sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_what, true);
							if (sclAttributeDefinition != null)
							{
								sclAttributeDefinitionList.Add(sclAttributeDefinition);
								sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_when, true);
								if (sclAttributeDefinition != null)
								{
									sclAttributeDefinitionList.Add(sclAttributeDefinition);
									sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_who, true);
									if (sclAttributeDefinition != null)
									{
										sclAttributeDefinitionList.Add(sclAttributeDefinition);
										sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_why, true);
										if (sclAttributeDefinition != null)
										{
											sclAttributeDefinitionList.Add(sclAttributeDefinition);
											hitem = new Hitem(sclMng, parent, node, sclAttributeDefinitionList, createXElement, reference, positionReference, referenceNoTyped);
											if (hitem != null && hitems != null)
											{
                                                // When a reference is given but is not in the list,
                                                // the Hitem is created but left out of the list.
                                                if (reference != null)
                                                {
                                                    int index = hitems.IndexOf(reference);
                                                    if (index != -1)
                                                    {
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            // For After, with the reference at index 4, the new
                                                            // Hitem goes to index 5.
                                                            index++;
                                                        }
                                                        hitems.Insert(index, hitem);
                                                    }
                                                }
                                                else
                                                    if(positionReference == SclPosition.After)
                                                    {
                                                        hitems.Add(hitem);
                                                    }
                                                    else if (positionReference == SclPosition.Before)
                                                    {
                                                        hitems.Insert(0, hitem);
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
			return hitem;
		}
		
		/// <summary>
        /// Load and Create the <see cref="SclMng.Core.Hitem"/> children of an element.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Hitem"
		/// EType: "Hitem"
        /// </remarks>
        /// <returns>
        /// A list of <see cref="SclMng.Core.Hitem"/> instances.
        /// </returns>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
            List<SclElement> hitems = null;
			if (parentElement != null)
			{
				// Only direct Hitem children in the SCL namespace are read, in document order.
				IEnumerable<XElement> sclElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Hitem);
                hitems = new List<SclElement>();
			    // Unlike the other elements, the last flag here is false, matching the 1..N
			    // multiplicity of Hitem; what the flag controls is decided in DeclareElement.
			    parentItem.DeclareElement(SclDef.SCL_E_Hitem, hitems, false, false);
				foreach (XElement sclElement in sclElements)
				{
				    SclMng.Core.Hitem.CreateAndAddToList(parentItem, sclElement, hitems);
				}
			}
			return hitems;
		}
        #endregion		
    }
}
