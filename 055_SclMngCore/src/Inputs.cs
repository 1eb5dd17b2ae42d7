using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Collections;
using System.Collections.ObjectModel;

namespace SclMng.Core
{
    /// <summary>
	/// Class representing a Inputs: &lt;<c>Inputs</c>>
	/// </summary>
	/// Definition of the scl element: Inputs.
	/// <remarks>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.LN0">LN0</see> at 0..1
    /// </para>
    /// <para>
    /// Element in type: <see cref="SclMng.Core.LN">LN</see> at 0..1
    /// </para>
    /// </remarks>
    /// <seealso cref="SclMng.Core.LN0"/>
    /// <seealso cref="SclMng.Core.LN"/>
	public class Inputs : SclElement
	{
        #region Links to Children
        List<SclElement> Texts = null;
        List<SclElement> Privates = null;
        List<SclElement> ExtRefs = null;
        #endregion

        #region GetValue and SetValue
        public string GetValue()
        {
            XElement xeValue = GetXElement();
            // Returns the concatenated text of the node, including text inside its Text, Private
            // and ExtRef children.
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
		/// Get or set the desc.		
		/// </summary>
		/// <remarks>
		/// ExtensionName: "SclAdesc"
		/// AType: "string"
		/// </remarks>
		public string SclAdesc
		{
			get
			{
				// The only attribute declared for Inputs.
				return GetAttribute(SclDef.SCL_A_desc);
			}
			set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
			}
		}
        #endregion			

        #region Child Texts
        /// <summary>
        /// Add a new element "Text" and insert it in the list of Texts of <see cref="SclMng.Core.Inputs"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.Text"/>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Texts is filled during CreateAndAddToList and stays null if the node was null.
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
            // The child is removed from the typed list before it is detached through RemoveChild.
            Texts.Remove(text);
            SclElement parent = GetParent();
            return RemoveChild(text);
        }
        #endregion
                
        #region Child Privates
        /// <summary>
        /// Add a new element "Private" and insert it in the list of Privates of <see cref="SclMng.Core.Inputs"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.Private"/>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Creates the Private and places it in Privates relative to the reference, or at
            // either end of the list.
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove the child <see cref="SclMng.Core.Private"/>.
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.SclElement"/>
        public XElement RemovePrivate(Private @private)
        {
            // @private is needed because private is a C# keyword.
            Privates.Remove(@private);
            SclElement parent = GetParent();
            return RemoveChild(@private);
        }
        #endregion        
                
        #region Child ExtRefs
        /// <summary>
        /// Add a new element "ExtRef" and insert it in the list of ExtRefs of <see cref="SclMng.Core.Inputs"/>. 
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.ExtRef"/>
        public ExtRef AddExtRef(XElement node, ExtRef reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Creates the ExtRef and places it in ExtRefs relative to the reference, or at either
            // end of the list.
            return ExtRef.CreateAndAddToList(this, node, ExtRefs, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove the child <see cref="SclMng.Core.ExtRef"/>.
        /// </summary>
        /// <remarks>
        /// </remarks>        
        /// <seealso cref="SclMng.Core.SclElement"/>
        public XElement RemoveExtRef(ExtRef extRef)
        {
            // The child is removed from the typed list before it is detached through RemoveChild.
            ExtRefs.Remove(extRef);
            SclElement parent = GetParent();
            return RemoveChild(extRef);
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
			// Returns null both when there are no Text children and when there are several.
			if(Texts.Count == 1)
			{
				text = Texts.First() as Text;
			}
			return text;
		}
        /// <summary>
		/// Return a new ReadOnlyCollection of Private.		
		/// </summary>
		/// <remarks>
		/// </remarks>
        /// <returns>
        /// A ReadOnlyCollection of <see cref="SclMng.Core.Private"/> instance.
        /// </returns>
		public ReadOnlyCollection<Private> GetPrivates()
        {
			// Builds a new list on each call; an entry of another type would appear as null.
			List<Private> outTypes = new List<Private>();
			foreach(SclElement sclElement in Privates)
			{
				outTypes.Add(sclElement as Private);
			}
			return outTypes.AsReadOnly();
		}
        /// <summary>
		/// Return a new ReadOnlyCollection of ExtRef.		
		/// </summary>
		/// <remarks>
		/// </remarks>
        /// <returns>
        /// A ReadOnlyCollection of <see cref="SclMng.Core.ExtRef"/> instance.
        /// </returns>
		public ReadOnlyCollection<ExtRef> GetExtRefs()
        {
			// Builds a new list on each call; an entry of another type would appear as null.
			List<ExtRef> outTypes = new List<ExtRef>();
			foreach(SclElement sclElement in ExtRefs)
			{
				outTypes.Add(sclElement as ExtRef);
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
        public Inputs Duplicate(SclElement sclElement = null, Inputs reference=null, SclPosition positionReference = SclPosition.After)
        {
            Inputs inputs = null;
            // Duplicates under the current parent unless another parent element is given.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement;
            if (parent != null)
	        {
                // Without a declared Inputs list on the parent, nothing is copied and null is
                // returned.
                List<SclElement> sclElementss = parent.GetList(SclDef.SCL_E_Inputs);
                if (sclElementss != null)
                {
                    // The deep copy includes every ExtRef, Private and Text, which are reloaded as
                    // typed children.
                    XElement x = new XElement(this.GetXElement());
                    if (x != null)
                    {
                        inputs = CreateAndAddToList(parent, x, sclElementss, true, reference, positionReference);
                    }
                }
            }
            return inputs;
        }
        #endregion		

        #region Inputs constructor and create
        /// <summary>
        /// Create a new instance of: <see cref="SclMng.Core.Inputs"/>.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Inputs"
        /// </remarks>
        /// <returns>
        /// A new Inputs instance.
        /// </returns>
        public Inputs(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, Inputs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
        /// Create a Inputs instance and add it in a List of <see cref="SclMng.Core.SclElement">SclElement</see> collection, if exist.
        /// </summary>
		/// <remarks>
        /// </remarks>
        /// <seealso cref="SclMng.Core.SclElement"/>
        /// <returns>
        /// A new Inputs instance.
        /// </returns>
		public static Inputs CreateAndAddToList(SclElement parent, XElement node, List<SclElement> inputss=null, bool createXElement=false, Inputs reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng=null, SclElement referenceNoTyped=null)
        {
			Inputs inputs = null;
			// A parent's own manager takes precedence over elementMng.
			SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
			if(sclMng != null)
			{
				SclAttributeDefinition sclAttributeDefinition = null;
				List<SclAttributeDefinition> sclAttributeDefinitionList = new List<SclAttributeDefinition>();
    			if (sclAttributeDefinitionList != null)
			    {
					// If the desc definition cannot be created, no Inputs is built and null is
					// returned.
					sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
					if (sclAttributeDefinition != null)
					{
						sclAttributeDefinitionList.Add(sclAttributeDefinition);
						inputs = new Inputs(sclMng, parent, node, sclAttributeDefinitionList, createXElement, reference, positionReference, referenceNoTyped);
						if (inputs != null)
						{
							if (inputss != null)
							{
                                // When a reference is given but is not in the list, the Inputs is
                                // created but left out of the list.
                                if (reference != null)
                                {
                                    int index = inputss.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            index++;
                                        }
                                        inputss.Insert(index, inputs);
                                    }
                                }
                                else
                                    if(positionReference == SclPosition.After)
                                    {
                                        inputss.Add(inputs);
                                    }
                                    else if (positionReference == SclPosition.Before)
                                    {
                                        inputss.Insert(0, inputs);
                                    }
							}
							// Child lists are loaded in the order Text, Private, ExtRef, after
							// this element is placed in its parent's list.
							inputs.Texts = Text.LoadAndCreateList(node, inputs);
							inputs.Privates = Private.LoadAndCreateList(node, inputs);
							inputs.ExtRefs = ExtRef.LoadAndCreateList(node, inputs);
						}
					}
				}
			}
			return inputs;
		}
		
		/// <summary>
        /// Load and Create the <see cref="SclMng.Core.Inputs"/> children of an element.		
        /// </summary>
        /// <remarks>
        /// ExtensionName: "Inputs"
		/// EType: "Inputs"
        /// </remarks>
        /// <returns>
        /// A list of <see cref="SclMng.Core.Inputs"/> instances.
        /// </returns>
		public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
		{
            List<SclElement> inputss = null;
			if (parentElement != null)
			{
				// Only direct Inputs children in the SCL namespace are read, in document order.
				IEnumerable<XElement> sclElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Inputs);
                inputss = new List<SclElement>();
			    // Registers the list on the parent before it is filled, so Duplicate can find it.
			    parentItem.DeclareElement(SclDef.SCL_E_Inputs, inputss, false, true);
				foreach (XElement sclElement in sclElements)
				{
				    SclMng.Core.Inputs.CreateAndAddToList(parentItem, sclElement, inputss);
				}
			}
			return inputss;
		}
        #endregion		
    }
}
