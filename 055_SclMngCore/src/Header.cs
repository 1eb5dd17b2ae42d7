using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Collections;

namespace SclMng.Core
{
    /// <summary>
	/// Class representing a Header: &lt;<c>Header</c>>
	/// </summary>
	/// Definition of the scl element: Header.
	/// <example>
    /// Notice that &lt;Header> is included in &lt;SCL>.
	/// <para>XSD fragment:
	/// </para>
	/// <code>
	/// <![CDATA[
	///                   <xs:element name="Header">
	///                    <xs:complexType>
	///                     <xs:sequence>
	///                      <xs:element ref="Text" minOccurs="0" maxOccurs="unbounded"/>
	///                      <xs:element ref="History" minOccurs="0"/>
	///                     </xs:sequence>
	///                     <xs:attribute name="id" type="xs:string" use="required"/>
	///                     <xs:attribute name="version" type="xs:string" use="required"/>
	///                     <xs:attribute name="revision" type="xs:string" use="required"/>
	///                     <xs:attribute name="toolID" type="xs:string" use="optional"/>
	///                     <xs:attribute name="nameStructure" use="optional" default="IEDName">
	///                      <xs:simpleType>
	///                       <xs:restriction base="xs:NMTOKEN">
	///                        <xs:enumeration value="IEDName"/>
	///                        <xs:enumeration value="FuncName"/>
	///                       </xs:restriction>
	///                      </xs:simpleType>
	///                     </xs:attribute>
	///                    </xs:complexType>
	///                   </xs:element>
	/// ]]>
	/// </code>
	/// <para/>
	/// </example>
	/// <remarks>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.SCL">SCL</see> at 0..1
    /// </para>
    /// </remarks>
    /// <seealso cref="SclMng.Core.SCL"/>
	public class Header : SclElement
	{
        #region Links to Children
        List<SclElement> Texts = null;
        List<SclElement> Historys = null;
        #endregion

        #region GetValue and SetValue
        /// <summary>
        /// Returns the concatenated text of the node and all its descendants, Text and History
        /// included.
        /// </summary>
        public string GetValue()
        {
            XElement xeValue = GetXElement();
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
		/// Get or set the id.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAid"
		/// AType: "string"
		/// </remarks>
		public string SclAid
		{
			get
			{
				// The id attribute, which the XSD fragment above marks as required.
				return GetAttribute(SclDef.SCL_A_id);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_id, value);
			}
		}
		
		/// <summary>
		/// Get or set the nameStructure.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAnameStructure"
		/// AType: "string"
		/// </remarks>
		public string SclAnameStructure
		{
			get
			{
				// The XSD fragment gives this attribute a default of "IEDName"; what the getter
				// returns when it is absent depends on GetAttribute.
				return GetAttribute(SclDef.SCL_A_nameStructure);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_nameStructure, value);
			}
		}
		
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
		/// Get or set the toolID.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAtoolID"
		/// AType: "string"
		/// </remarks>
		public string SclAtoolID
		{
			get
			{
				// The toolID attribute, which the XSD fragment marks as optional.
				return GetAttribute(SclDef.SCL_A_toolID);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_toolID, value);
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
        #endregion			

        #region Parents
 
        /// <summary>
        /// Return the parent element as type <see cref="SclMng.Core.SCL">SCL</see>
		/// </summary>
		/// <remarks>
		/// </remarks>
		/// <seealso cref="SclMng.Core.SCL"/>
		public SCL GetSCL()
		{
			// Returns null when there is no parent or the parent is not an SCL element.
			return GetParent() as SCL;
		}
        
        #endregion			

        #region Child Texts
        /// <summary>
        /// Add a new element "Text" and insert it in the list of Texts of <see cref="SclMng.Core.Header"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.Text"/>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Texts is null until CreateAndAddToList has loaded the children; the created Text is
            // then placed relative to the reference.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove the child <see cref="Text"/>.
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.SclElement"/>
        public XElement RemoveText(Text text)
        {
            // The Text is dropped from the typed list first, then detached through RemoveChild,
            // whose XElement is returned.
            Texts.Remove(text);
            SclElement parent = GetParent();
            // The parent local above is never used; removal depends only on this element.
            return RemoveChild(text);
        }
        #endregion
                
        #region Child Historys
        /// <summary>
        /// Add a new element "History" and insert it in the list of Historys of <see cref="SclMng.Core.Header"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.History"/>
        public History AddHistory(XElement node, History reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Historys is filled during CreateAndAddToList; the XSD allows at most one History,
            // but nothing here enforces that.
            return History.CreateAndAddToList(this, node, Historys, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove the child <see cref="SclMng.Core.History"/>.
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.SclElement"/>
        public XElement RemoveHistory(History history)
        {
            // The child is removed from the typed list before it is detached through RemoveChild.
            Historys.Remove(history);
            SclElement parent = GetParent();
            return RemoveChild(history);
        }
        /// <summary>
		/// Return the Text instance.		
		/// </summary>
		/// <remarks>
		/// Return null unless there is exactly one child.
		/// </remarks>
        /// <seealso cref="SclMng.Core.Text"/>
        /// <returns>
        /// A <see cref="SclMng.Core.Text"/> instance.
        /// </returns>
		public Text GetText()
        {
			Text text = null;
			// Returns null both when there are no Text children and when there are several; throws
			// if Texts was never loaded.
			if(Texts.Count == 1)
			{
				text = Texts.First() as Text;
			}
			return text;
		}
        /// <summary>
		/// Return the History instance.		
		/// </summary>
		/// <remarks>
		/// Return null unless there is exactly one child.
		/// </remarks>
        /// <seealso cref="SclMng.Core.History"/>
        /// <returns>
        /// A <see cref="SclMng.Core.History"/> instance.
        /// </returns>
		public History GetHistory()
        {
			History history = null;
			// Returns null both when there are no History children and when there are several.
			if(Historys.Count == 1)
			{
				history = Historys.First() as History;
			}
			return history;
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
        public Header Duplicate(SclElement sclElement = null, Header reference=null, SclPosition positionReference = SclPosition.After)
        {
            Header header = null;
            // Duplicates under the current parent unless another parent element is given.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
	        {
                // Without a declared Header list on the parent, nothing is copied and null is
                // returned.
                List<SclElement> sclElementss = parent.GetList(SclDef.SCL_E_Header);
                if (sclElementss != null)
                {
                    // The deep copy carries the Text and History children, which
                    // CreateAndAddToList then reads back into typed children.
                    XElement x = new XElement(this.GetXElement());
                    if (x != null)
                    {
                        header = CreateAndAddToList(parent, x, sclElementss, true, reference, positionReference);
                    }
                }
            }
            return header;
        }
        #endregion		

        #region Header constructor and create
        /// <summary>
        /// Create a new instance of: <see cref="SclMng.Core.Header"/>.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Header"
        /// </remarks>
        /// <returns>
        /// A new Header instance.
        /// </returns>
        public Header(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, Header reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
        /// Create a Header instance and add it in a List of <see cref="SclMng.Core.SclElement">SclElement</see> collection, if exist.
        /// </summary>
		/// <remarks>
        /// </remarks>
        /// <seealso cref="SclMng.Core.SclElement"/>
        /// <returns>
        /// A new Header instance.
        /// </returns>
		public static Header CreateAndAddToList(SclElement parent, XElement node, List<SclElement> headers=null, bool createXElement=false, Header reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng=null, SclElement referenceNoTyped=null)
        {
			Header header = null;
			// A parent's own manager takes precedence over elementMng.
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if(sclMng != null)
			{
				SclAttributeDefinition sclAttributeDefinition = null;
				List<SclAttributeDefinition> sclAttributeDefinitionList = new List<SclAttributeDefinition>();
    			if (sclAttributeDefinitionList != null)
			    {
					// Every declaration passes true; whatever that flag means, it is the same for
					// required and optional attributes. If any Create returns null, the nesting
					// stops and no Header is built.
					sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_id, true);
					if (sclAttributeDefinition != null)
					{
						sclAttributeDefinitionList.Add(sclAttributeDefinition);
						sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_nameStructure, true);
						if (sclAttributeDefinition != null)
						{
							sclAttributeDefinitionList.Add(sclAttributeDefinition);
							sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_revision, true);
							if (sclAttributeDefinition != null)
							{
								sclAttributeDefinitionList.Add(sclAttributeDefinition);
								sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_toolID, true);
								if (sclAttributeDefinition != null)
								{
									sclAttributeDefinitionList.Add(sclAttributeDefinition);
									sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_version, true);
									if (sclAttributeDefinition != null)
									{
										sclAttributeDefinitionList.Add(sclAttributeDefinition);
										// The instance is constructed only after all five
										// attribute definitions exist.
										header = new Header(sclMng, parent, node, sclAttributeDefinitionList, createXElement, reference, positionReference, referenceNoTyped);
										if (header != null)
										{
											if (headers != null)
											{
                                                // When a reference is given but is not in the list,
                                                // the Header exists yet is left out of the list.
                                                if (reference != null)
                                                {
                                                    int index = headers.IndexOf(reference);
                                                    if (index != -1)
                                                    {
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            // For After, with the reference at index 0, the new
                                                            // Header goes to index 1.
                                                            index++;
                                                        }
                                                        headers.Insert(index, header);
                                                    }
                                                }
                                                else
                                                    if(positionReference == SclPosition.After)
                                                    {
                                                        headers.Add(header);
                                                    }
                                                    else if (positionReference == SclPosition.Before)
                                                    {
                                                        headers.Insert(0, header);
                                                    }
											}
											// Children are loaded after the Header is placed in
											// its list; with a null node both child lists stay
											// null, and GetText, GetHistory and the Add and Remove
											// methods would then fail.
											header.Texts = Text.LoadAndCreateList(node, header);
											header.Historys = History.LoadAndCreateList(node, header);
										}
									}
								}
							}
						}
					}
				}
			}
			return header;
		}
		
		/// <summary>
        /// Load and Create the <see cref="SclMng.Core.Header"/> children of an element.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Header"
		/// EType: "Header"
        /// </remarks>
        /// <returns>
        /// A list of <see cref="SclMng.Core.Header"/> instances.
        /// </returns>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
            List<SclElement> headers = null;
			if (parentElement != null)
			{
				// Only direct Header children in the SCL namespace are read, in document order.
				IEnumerable<XElement> sclElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Header);
                headers = new List<SclElement>();
			    // Registers the list on the parent before it is filled, so Duplicate can find it.
			    parentItem.DeclareElement(SclDef.SCL_E_Header, headers, false, true);
				foreach (XElement sclElement in sclElements)
				{
				    SclMng.Core.Header.CreateAndAddToList(parentItem, sclElement, headers);
				}
			}
			return headers;
		}
        #endregion		
    }
}
