using System;
using System.Collections.Generic;
using System.Xml.Linq;
using System.Collections;

namespace SclMng.Core
{
    /// <summary>
	/// Class representing a GetDirectory.
	/// </summary>
	/// Definition of the scl element: GetDirectory.
	/// <remarks>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.Services">Services</see> at 0..1
    /// </para>
    /// </remarks>
    /// <seealso cref="SclMng.Core.Services"/>
	public class GetDirectory : SclElement
	{		
        #region GetValue and SetValue
        /// <summary>
        /// Returns the text content of this element's XML node, which concatenates the text of
        /// every descendant node, not only direct text.
        /// </summary>
        public string GetValue()
        {
            XElement xeValue = GetXElement();
            return xeValue.Value;
        }
        /// <summary>
        /// Routes the change through SclOperation.EChange with this element's change-set handlers
        /// rather than assigning XElement.Value directly.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(this.Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }
        #endregion

        #region Parents
 
        /// <summary>
        /// Return the parent element as type <see cref="SclMng.Core.Services">Services</see>
		/// </summary>
		/// <remarks>
		/// </remarks>
		/// <seealso cref="SclMng.Core.Services"/>
		public Services GetServices()
		{
			// Returns null when there is no parent or the parent is not a Services element; the
			// cast never throws.
			return GetParent() as Services;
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
        public GetDirectory Duplicate(SclElement sclElement = null, GetDirectory reference=null, SclPosition positionReference = SclPosition.After)
        {
            // Stays null, and is what the method returns, when there is no parent or the parent
            // has declared no GetDirectory list.
            GetDirectory getDirectory = null;
            // Duplicates under the current parent unless another parent element is given.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
	        {
                // The parent must have declared a GetDirectory list (see LoadAndCreateList);
                // without one nothing is copied and null is returned.
                List<SclElement> sclElementss = parent.GetList(SclDef.SCL_E_GetDirectory);
                if (sclElementss != null)
                {
                    // The XElement copy constructor deep-copies the node with its attributes and
                    // children, so the duplicate never shares XML with this element.
                    XElement x = new XElement(this.GetXElement());
                    if (x != null)
                    {
                        // Passing true for createXElement lets the base class insert the copied
                        // node into the parent's XML, placed relative to the reference.
                        getDirectory = CreateAndAddToList(parent, x, sclElementss, true, reference, positionReference);
                    }
                }
            }
            return getDirectory;
        }
        #endregion		

        #region GetDirectory constructor and create
        /// <summary>
        /// Create a new instance of: <see cref="SclMng.Core.GetDirectory"/>.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "GetDirectory"
        /// </remarks>
        /// <returns>
        /// A new GetDirectory instance.
        /// </returns>
        public GetDirectory(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GetDirectory reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
		{
    		// A parentless instance is not registered as anyone's child but is still announced
    		// through OnCreated.
    		if(parent != null)
			{
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
		}
		
		/// <summary>
        /// Create a GetDirectory instance and add it in a List of <see cref="SclMng.Core.SclElement">SclElement</see> collection, if exist.
        /// </summary>
		/// <remarks>
		/// </remarks>
        /// <seealso cref="SclMng.Core.SclElement"/>
        /// <returns>
        /// A new GetDirectory instance.
        /// </returns>
		public static GetDirectory CreateAndAddToList(SclElement parent, XElement node, List<SclElement> getDirectorys=null, bool createXElement=false, GetDirectory reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng=null, SclElement referenceNoTyped=null)
        {
			// Stays null when no manager can be found, either from the parent or from elementMng.
			GetDirectory getDirectory = null;
			// A parent's own manager takes precedence; elementMng is used only when there is no
			// parent.
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if(sclMng != null)
			{
				// GetDirectory declares no attributes, so the definition list is always empty.
				List<SclAttributeDefinition> sclAttributeDefinitionList = new List<SclAttributeDefinition>();
    			if (sclAttributeDefinitionList != null)
			    {
					getDirectory = new GetDirectory(sclMng, parent, node, sclAttributeDefinitionList, createXElement, reference, positionReference, referenceNoTyped);
					if (getDirectory != null && getDirectorys != null)
					{
                        // When a reference is given but is not in the list, the instance is still
                        // created but is left out of the list.
                        if (reference != null)
                        {
                            int index = getDirectorys.IndexOf(reference);
                            if (index != -1)
                            {
                                if (positionReference == SclPosition.After)
                                {
                                    // For After, one is added to the index: with the reference at
                                    // index 2, the new item goes to index 3.
                                    index++;
                                }
                                getDirectorys.Insert(index, getDirectory);
                            }
                        }
                        else
                            if(positionReference == SclPosition.After)
                            {
                                getDirectorys.Add(getDirectory);
                            }
                            else if (positionReference == SclPosition.Before)
                            {
                                getDirectorys.Insert(0, getDirectory);
                            }
					}
				}
			}
			return getDirectory;
		}
		
		/// <summary>
        /// Load and Create the <see cref="SclMng.Core.GetDirectory"/> children of an element.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "GetDirectory"
		/// EType: "GetDirectory"
        /// </remarks>
        /// <returns>
        /// A list of <see cref="SclMng.Core.GetDirectory"/> instances.
        /// </returns>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
            // Stays null when parentElement is null; then no list is declared on the parent item.
            List<SclElement> getDirectorys = null;
			if (parentElement != null)
			{
				IEnumerable<XElement> sclElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GetDirectory);
                getDirectorys = new List<SclElement>();
			    // Registers the list on the parent before it is filled, so Duplicate can later
			    // find it through GetList.
			    parentItem.DeclareElement(SclDef.SCL_E_GetDirectory, getDirectorys, false, true);
				// Only direct children in the SCL namespace are read, in document order.
				foreach (XElement sclElement in sclElements)
				{
				    SclMng.Core.GetDirectory.CreateAndAddToList(parentItem, sclElement, getDirectorys);
				}
			}
			return getDirectorys;
		}
        #endregion		
    }
}
