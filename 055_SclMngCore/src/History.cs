using System;
using System.Collections.Generic;
using System.Xml.Linq;
using System.Collections;
using System.Collections.ObjectModel;

namespace SclMng.Core
{
    /// <summary>
	/// Class representing a History: &lt;<c>History</c>>
	/// </summary>
	/// Definition of the scl element: History.
	/// <example>
    /// Notice that &lt;History> is included in &lt;Header>.
	/// <para>XSD fragment:
	/// </para>
	/// <code>
	/// <![CDATA[
	///                    <xs:element name="History">
	///                     <xs:complexType>
	///                      <xs:sequence>
	///                       <xs:element ref="Hitem" maxOccurs="unbounded"/>
	///                      </xs:sequence>
	///                     </xs:complexType>
	///                    </xs:element>
	/// ]]>
	/// </code>
	/// <para/>
	/// </example>
	/// <remarks>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.Header">Header</see> at 0..1
    /// </para>
    /// Owner for this collection: <see cref="Hitem"/>
    /// </remarks>
    /// <seealso cref="SclMng.Core.Header"/>
    /// <seealso cref="Hitem"/>
	public class History : SclElement
	{
        #region Links to Children
        /// <summary>
        /// Filled by Hitem.LoadAndCreateList during creation; it stays null if the node was null.
        /// </summary>
        List<SclElement> Hitems = null;
        #endregion

        #region GetValue and SetValue
        public string GetValue()
        {
            XElement xeValue = GetXElement();
            // Returns the concatenated text of the node and all its Hitem descendants.
            return xeValue.Value;
        }
        public void SetValue(string s)
        {
            // Delegates to SclOperation.EChange with this element's change-set handlers.
            SclOperation.EChange(this.Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }
        #endregion

        #region Parents
 
        /// <summary>
        /// Return the parent element as type <see cref="SclMng.Core.Header">Header</see>
		/// </summary>
		/// <remarks>
		/// </remarks>
		/// <seealso cref="SclMng.Core.Header"/>
		public Header GetHeader()
		{
			// Returns null when there is no parent or the parent is not a Header.
			return GetParent() as Header;
		}
        
        #endregion			

        #region Child Hitems
        /// <summary>
        /// Add a new element "Hitem" and insert it in the list of Hitems of <see cref="SclMng.Core.History"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.Hitem"/>
        public Hitem AddHitem(XElement node, Hitem reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Creates the Hitem and places it in Hitems relative to the reference, or at either
            // end of the list.
            return Hitem.CreateAndAddToList(this, node, Hitems, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove the child <see cref="SclMng.Core.Hitem"/>.
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.SclElement"/>
        public XElement RemoveHitem(Hitem hitem)
        {
            // Removing the last Hitem leaves a History that the XSD (1..N) does not allow; no
            // check is made here.
            Hitems.Remove(hitem);
            SclElement parent = GetParent();
            return RemoveChild(hitem);
        }
        /// <summary>
		/// Return a new ReadOnlyCollection of Hitem.		
		/// </summary>
		/// <remarks>
		/// </remarks>
        /// <returns>
        /// A ReadOnlyCollection of <see cref="SclMng.Core.Hitem"/> instance.
        /// </returns>
		public ReadOnlyCollection<Hitem> GetHitems()
        {
			// Builds a new list on each call, so later additions do not show in a collection
			// already returned.
			List<Hitem> outTypes = new List<Hitem>();
			foreach(SclElement sclElement in Hitems)
			{
				// A non-Hitem entry would be added as null, because the cast uses as.
				outTypes.Add(sclElement as Hitem);
			}
			return outTypes.AsReadOnly();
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
        public History Duplicate(SclElement sclElement = null, History reference=null, SclPosition positionReference = SclPosition.After)
        {
            History history = null;
            // Duplicates under the current parent unless another parent element is given.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
	        {
                // Without a declared History list on the parent, nothing is copied and null is
                // returned.
                List<SclElement> sclElementss = parent.GetList(SclDef.SCL_E_History);
                if (sclElementss != null)
                {
                    // The deep copy includes every Hitem, so the duplicate reloads its own history
                    // items.
                    XElement x = new XElement(this.GetXElement());
                    if (x != null)
                    {
                        history = CreateAndAddToList(parent, x, sclElementss, true, reference, positionReference);
                    }
                }
            }
            return history;
        }
        #endregion		

        #region History constructor and create
        /// <summary>
        /// Create a new instance of: <see cref="SclMng.Core.History"/>.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "History"
        /// </remarks>
        /// <returns>
        /// A new History instance.
        /// </returns>
        public History(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, History reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
        /// Create a History instance and add it in a List of <see cref="SclMng.Core.SclElement">SclElement</see> collection, if exist.
        /// </summary>
		/// <remarks>
        /// </remarks>
        /// <seealso cref="SclMng.Core.SclElement"/>
        /// <returns>
        /// A new History instance.
        /// </returns>
		public static History CreateAndAddToList(SclElement parent, XElement node, List<SclElement> historys=null, bool createXElement=false, History reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng=null, SclElement referenceNoTyped=null)
        {
			History history = null;
			// A parent's own manager takes precedence over elementMng.
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if(sclMng != null)
			{
				// History declares no attributes, so the definition list is always empty.
				List<SclAttributeDefinition> sclAttributeDefinitionList = new List<SclAttributeDefinition>();
    			if (sclAttributeDefinitionList != null)
			    {
					history = new History(sclMng, parent, node, sclAttributeDefinitionList, createXElement, reference, positionReference, referenceNoTyped);
					if (history != null)
					{
						if (historys != null)
						{
                            // When a reference is given but is not in the list, the History is
                            // created but left out of the list.
                            if (reference != null)
                            {
                                int index = historys.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After)
                                    {
                                        index++;
                                    }
                                    historys.Insert(index, history);
                                }
                            }
                            else
                                if(positionReference == SclPosition.After)
                                {
                                    historys.Add(history);
                                }
                                else if (positionReference == SclPosition.Before)
                                    {
                                        historys.Insert(0, history);
                                    }
						}
						// Hitems are loaded from node after this History is placed in its parent's
						// list.
						history.Hitems = Hitem.LoadAndCreateList(node, history);
					}
				}
			}
			return history;
		}
		
		/// <summary>
        /// Load and Create the <see cref="SclMng.Core.History"/> children of an element.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "History"
		/// EType: "History"
        /// </remarks>
        /// <returns>
        /// A list of <see cref="SclMng.Core.History"/> instances.
        /// </returns>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
            List<SclElement> historys = null;
			if (parentElement != null)
			{
				// Only direct History children in the SCL namespace are read, in document order.
				IEnumerable<XElement> sclElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_History);
                historys = new List<SclElement>();
			    // Registers the list on the parent before it is filled, so Duplicate can find it.
			    parentItem.DeclareElement(SclDef.SCL_E_History, historys, false, true);
				foreach (XElement sclElement in sclElements)
				{
				    SclMng.Core.History.CreateAndAddToList(parentItem, sclElement, historys);
				}
			}
			return historys;
		}
        #endregion		
    }
}
