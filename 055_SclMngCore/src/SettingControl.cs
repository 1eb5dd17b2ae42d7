using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class SettingControl
    * 
    *  <xs:element name="SettingControl">
	*    <xs:complexType>
	*	  <xs:sequence>
	*	    <xs:element name="Text" type="Text" minOccurs="0"/> <!-- Min=0 (for compatibility with the deprecated attribute "desc") -->
	*       <xs:element name="Private" type="Private" minOccurs="0" maxOccurs="unbounded"/> <!-- extension --> 
	*     </xs:sequence>
	*     <xs:attribute name="actSG" type="xs:unsignedInt" use="required"/> <!-- Description: Definition of currently active setting group. In the IED section, this definition is used to indicate the currently active SG of the IED. The value range is from one to the defined numOfSGs. For SCL IED capability descriptions, this attribute shall be ignored. -->
	*     <xs:attribute name="numOfSGs" type="xs:unsignedInt" use="required"/>  <!-- Description: Definition of possible number of setting groups for IED -->
    *     <xs:attribute name="resvTms" type="xs:unsignedInt" use="optional"/> <!-- Description: Specifies the IED’s time reservation time (unit:s). When this attribute exists in the IED section, a write shall be reserved resvTms seconds. In all cases where setting write in an IED adds to the reservation, the IED sections defined here shall be applied. -->
	*     <xs:attribute name="desc" type="xs:string" use="optional"/>  <!-- Description: Description attribute -->
	*   </xs:complexType>
	*  </xs:element>
    *
    * *****************************************************************/
    public class SettingControl : SclElement
    {
        #region Attributes
        /**************************************************************
        * Attributes
        *************************************************************/
		#endregion Attributes
        #region Private Attributes

		private List<SclElement> Texts;
		/// <summary>
		/// Texts and Privates are set only by CreateAndAddToList; until then they are null and the
		/// accessors below would throw.
		/// </summary>
		private List<SclElement> Privates;
		#endregion Private Attributes

        #region SclMng Methods
        /// <summary>
        /// Returns the concatenated text content of the element, including that of child elements
        /// such as Text.
        /// </summary>
        public string GetValue ()
        {
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            // Recorded through SclOperation.EChange with this element's change-set value and
            // number.
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        #endregion

        #region Shortcut Methods
        /**************************************************************
        * Getter and setter methods for attributes and elements
        **************************************************************/
		
		public string SclAactSG
		{
            get { return GetAttribute(SclDef.SCL_A_actSG); }
            set { SetAttribute(SclDef.SCL_A_actSG, value); }
		}
		
		/// <summary>
		/// desc is optional in the schema; the getter result depends on GetAttribute when it is
		/// absent.
		/// </summary>
		public string SclAdesc
		{
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
		}
		
		/// <summary>
		/// numOfSGs is required by the schema and held as its raw string.
		/// </summary>
		public string SclAnumOfSGs
		{
            get { return GetAttribute(SclDef.SCL_A_numOfSGs); }
            set { SetAttribute(SclDef.SCL_A_numOfSGs, value); }
		}
		
		/// <summary>
		/// resvTms is an optional time in seconds, kept as a string.
		/// </summary>
		public string SclAresvTms
		{
            get { return GetAttribute(SclDef.SCL_A_resvTms); }
            set { SetAttribute(SclDef.SCL_A_resvTms, value); }
		}
		#endregion Shortcut Methods

        #region Relation Methods
        public LN0 GetLN0()
        {
            // Returns null when the parent is not an LN0.
            return GetParent() as LN0;
        }

		    /**************************************************************
		    * <summary>
		    *  Create a Text and add it to its List (if given list is not null) or to corresponding List
		    *   in parent 
		    * </summary>
		    * <param name="node">XML element used to create this Text</param>
		    * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
		    * <param name="positionReference">Type of position reference</param>
		    * <returns> The created Text</returns>
		    ************************************************************/
		    public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		    {
		        // Passing true for createXElement adds the new Text to the XML tree as well as to
		        // Texts.
		        return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
		    }
		    /**************************************************************
		    * <summary>
		    *  Remove a Text form its List
		    *   in parent 
		    * </summary>
		    * <param name="text">the removed Text</param>
		    * <returns> The deleted Text</returns>
		    ************************************************************/
		    public XElement RemoveText(Text text)
		    {
		        // The object list entry is removed first, then RemoveChild detaches it from this
		        // element and returns the removed XElement.
		        Texts.Remove(text);
		        // The parent fetched here is not used by the removal.
		        SclElement parent = this.GetParent ();
		        return this.RemoveChild (text);
		    }
		    /**************************************************************
		    * <summary>
		    *  Create a Private and add it to its List (if given list is not null) or to corresponding List
		    *   in parent 
		    * </summary>
		    * <param name="node">XML element used to create this Private</param>
		    * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
		    * <param name="positionReference">Type of position reference</param>
		    * <returns> The created Private</returns>
		    ************************************************************/
		    public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		    {
		        return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
		    }
		    /**************************************************************
		    * <summary>
		    *  Remove a Private form its List
		    *   in parent 
		    * </summary>
		    * <param name="private">the removed Private</param>
		    * <returns> The deleted Private</returns>
		    ************************************************************/
		    public XElement RemovePrivate(Private @private)
		    {
		        // Removes from Privates before detaching the child, mirroring RemoveText.
		        Privates.Remove(@private);
		        SclElement parent = this.GetParent ();
		        return this.RemoveChild (@private);
		    }/**************************************************************
            * <summary>
            *  Get the element Text
            * </summary>
            ************************************************************/
        public Text GetText()
        {
            Text element = null;
            // Returns a Text only when exactly one exists; zero or several give null.
            if (Texts.Count == 1)
            {
                element = Texts.First() as Text;
            }
            return element;
        }
        /**************************************************************
        * <summary>
        *  Get a read only list of the Private(s)
        * </summary>
        ************************************************************/
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a fresh typed copy each call, so changes to the returned collection never
            // touch Privates; entries that are not Private become null.
            List<Private> privates = new List<Private>();
            foreach (var item in Privates)
            {
                privates.Add(item as Private);
            }
            return privates.AsReadOnly();
        }
		#endregion Relation Methods

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public SettingControl Duplicate(SclElement sclElement = null, SettingControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            SettingControl item = null;
            // Defaults to this element's own parent when no target is given.
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // Null is returned if the target parent has no SettingControl list declared.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_SettingControl);
                if (list != null)
                {
                    // Deep copy of the XML, including Text and Private children, which are
                    // reloaded below.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        item = SettingControl.CreateAndAddToList(parent, element, list, true, reference, positionReference);
                    }
                }
            }
            return item;
        }

        #endregion

        #region Constructor
        /**************************************************************
        * Constructor
        *************************************************************/

        public SettingControl(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, SettingControl reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
            // The new control registers with its parent after the base constructor has attached
            // the XML.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion Constructor

        #region List
        /**************************************************************
        * <summary>
        *  Create a SettingControl and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this SettingControl</param>
        * <param name="settingControls">List where this SettingControl has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created SettingControl</returns>
        ************************************************************/
        public static SettingControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> settingControls = null, bool createXElement = false
                , SettingControl reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SettingControl settingControl = null;
            // Without a parent, elementMng must be supplied or null is returned.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                SclAttributeDefinition attributeDefinition = null;
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                        // Definitions are added in a fixed order: actSG, desc, numOfSGs, resvTms;
                        // any Create returning null stops creation and null is returned.
                        attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_actSG, true);
                        if (attributeDefinition != null)
                        {
                            attributsDefinition.Add(attributeDefinition);
                            attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                            if (attributeDefinition != null)
                            {
                                attributsDefinition.Add(attributeDefinition);
                                attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_numOfSGs, true);
                                if (attributeDefinition != null)
                                {
                                    attributsDefinition.Add(attributeDefinition);
                                    attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_resvTms, true);
                                    if (attributeDefinition != null)
                                    {
                                        attributsDefinition.Add(attributeDefinition);
                                        settingControl = new SettingControl(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                            if (settingControl != null)
                            {
                            if (settingControls != null)
                            {
                                // A reference not present in the list leaves the new item out of
                                // the list, though it is still created.
                                if (reference != null)
                                {
                                    int index = settingControls.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            // Example: reference at index 0 with After gives
                                            // insertion at 1.
                                            index += 1; // insert after reference
                                        }
                                        settingControls.Insert(index, settingControl);
                                    }
                                }
                                else
                                {
                                    // With no reference only After and First place the item; other
                                    // positions skip the list.
                                    if (positionReference == SclPosition.After)
                                    {
                                        settingControls.Add(settingControl);

                                    }
                                    else if (positionReference == SclPosition.First)
                                    {
                                        settingControls.Insert(0, settingControl);

                                    }
                                }
                            }
                            // Child lists are loaded after the item is placed, and even when
                            // settingControls is null, so Texts and Privates are always set once
                            // construction succeeds.
                            settingControl.Texts = Text.LoadAndCreateList (node, settingControl);
                            // Loaded from node, so for a duplicate the copied Private children get
                            // their own objects.
                            settingControl.Privates = Private.LoadAndCreateList (node, settingControl);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return settingControl;
        }
        /**************************************************************
        * <summary>
        *  Load the SettingControl elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of SettingControl in scl file</param>
        * <returns>the created List of SettingControl</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> settingControls = null;
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace are taken; elements in other
                // namespaces are ignored.
                IEnumerable<XElement> settingControlElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SettingControl);

                settingControls = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_SettingControl, settingControls, false, true);

                // create elements and append them to list
                foreach (XElement item in settingControlElements)
                {
                    // Each loaded SettingControl also loads its own Text and Private children.
                    SettingControl.CreateAndAddToList(parentItem, item, settingControls);
                }
            }
            return settingControls;
        }

        #endregion List
    }
}
