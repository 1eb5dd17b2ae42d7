using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class SettingGroups
    * 
    *  <xs:element name="SettingGroups">
	*    <xs:complexType>
	*      <xs:sequence>
	*        <xs:element name="SGEdit" type="" minOccurs="0"/> 
	*        <xs:element name="ConfSG" type="" minOccurs="0"/>
	*      </xs:sequence>
	*    </xs:complexType>
	*  </xs:element>
    *
    * *****************************************************************/
    public class SettingGroups : SclElement
    {
        #region Attributes
        /**************************************************************
        * Attributes
        *************************************************************/
		#endregion Attributes
        #region Private Attributes

		private List<SclElement> SGEdits;
		/// <summary>
		/// SGEdits and ConfSGs stay null until CreateAndAddToList loads them; the getters and
		/// remove methods below need them set.
		/// </summary>
		private List<SclElement> ConfSGs;
		#endregion Private Attributes

        #region SclMng Methods
        public string GetValue ()
        {
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        /// <summary>
        /// Returns null when the parent is not a Services element.
        /// </summary>
        public Services    GetServices ()
        {
            return GetParent() as Services;
        }
        #endregion

        #region Operation Methods
        /**************************************************************
        * List operation methods
        **************************************************************/
		    /**************************************************************
		    * <summary>
		    *  Create a SGEdit and add it to its List (if given list is not null) or to corresponding List
		    *   in parent 
		    * </summary>
		    * <param name="node">XML element used to create this SGEdit</param>
		    * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
		    * <param name="positionReference">Type of position reference</param>
		    * <returns> The created SGEdit</returns>
		    ************************************************************/
		    public SGEdit AddSGEdit(XElement node, SGEdit reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		    {
		        // createXElement is true, so the SGEdit is also placed in the XML tree.
		        return SGEdit.CreateAndAddToList(this, node, SGEdits, true, reference, positionReference, null, referenceNoTyped);
		    }
		    /**************************************************************
		    * <summary>
		    *  Remove a SGEdit form its List
		    *   in parent 
		    * </summary>
		    * <param name="sGEdit">the removed SGEdit</param>
		    * <returns> The deleted SGEdit</returns>
		    ************************************************************/
		    public XElement RemoveSGEdit(SGEdit sGEdit)
		    {
		        // List entry removed first, then the child is detached and its XElement returned.
		        SGEdits.Remove(sGEdit);
		        SclElement parent = this.GetParent ();
		        return this.RemoveChild (sGEdit);
		    }
		    /**************************************************************
		    * <summary>
		    *  Create a ConfSG and add it to its List (if given list is not null) or to corresponding List
		    *   in parent 
		    * </summary>
		    * <param name="node">XML element used to create this ConfSG</param>
		    * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
		    * <param name="positionReference">Type of position reference</param>
		    * <returns> The created ConfSG</returns>
		    ************************************************************/
		    public ConfSG AddConfSG(XElement node, ConfSG reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
		    {
		        // createXElement is true, so the ConfSG joins the XML tree as well as ConfSGs.
		        return ConfSG.CreateAndAddToList(this, node, ConfSGs, true, reference, positionReference, null, referenceNoTyped);
		    }
		    /**************************************************************
		    * <summary>
		    *  Remove a ConfSG form its List
		    *   in parent 
		    * </summary>
		    * <param name="confSG">the removed ConfSG</param>
		    * <returns> The deleted ConfSG</returns>
		    ************************************************************/
		    public XElement RemoveConfSG(ConfSG confSG)
		    {
		        // Same order as RemoveSGEdit: list first, then RemoveChild.
		        ConfSGs.Remove(confSG);
		        SclElement parent = this.GetParent ();
		        return this.RemoveChild (confSG);
		    }/**************************************************************
            * <summary>
            *  Get the element SGEdit
            * </summary>
            ************************************************************/
        public SGEdit GetSGEdit()
        {
            SGEdit element = null;
            // Schema allows at most one SGEdit; zero or several give null.
            if (SGEdits.Count == 1)
            {
                element = SGEdits.First() as SGEdit;
            }
            return element;
        }
        /**************************************************************
        * <summary>
        *  Get the element ConfSG
        * </summary>
        ************************************************************/
        public ConfSG GetConfSG()
        {
            ConfSG element = null;
            // Zero or several ConfSG entries give null.
            if (ConfSGs.Count == 1)
            {
                element = ConfSGs.First() as ConfSG;
            }
            return element;
        }
		#endregion Operation Methods

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public SettingGroups Duplicate(SclElement sclElement = null, SettingGroups reference = null, SclPosition positionReference = SclPosition.After)
        {
            SettingGroups item = null;
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // Null is returned if the target parent has not declared a SettingGroups list.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_SettingGroups);
                if (list != null)
                {
                    // Deep XML copy, so SGEdit and ConfSG children are copied and reloaded as new
                    // objects.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        item = SettingGroups.CreateAndAddToList(parent, element, list, true, reference, positionReference);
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

        public SettingGroups(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, SettingGroups reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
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
        *  Create a SettingGroups and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this SettingGroups</param>
        * <param name="settingGroupss">List where this SettingGroups has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created SettingGroups</returns>
        ************************************************************/
        public static SettingGroups CreateAndAddToList(SclElement parent, XElement node, List<SclElement> settingGroupss = null, bool createXElement = false
                , SettingGroups reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SettingGroups settingGroups = null;
            // Without a parent, elementMng must be given, else null.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                // SettingGroups declares no attributes.
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                    settingGroups = new SettingGroups(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                    if (settingGroups != null)
                    {
                        if (settingGroupss != null)
                        {
                            if (reference != null)
                            {
                                // A reference missing from the list means the new item is created
                                // but not listed.
                                int index = settingGroupss.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After)
                                    {
                                        index += 1; // insert after reference
                                    }
                                    settingGroupss.Insert(index, settingGroups);
                                }
                            }
                            else
						    {
                                // Without a reference, only After appends and First prepends.
                                if (positionReference == SclPosition.After)
							    {
                                    settingGroupss.Add(settingGroups);

                                }
                                else if (positionReference == SclPosition.First)
							    {
                                    settingGroupss.Insert(0, settingGroups);

                                }
						    }
                        }
                        // Children are loaded after placement, whether or not a list was given, so
                        // SGEdits and ConfSGs are set whenever construction succeeds.
                        settingGroups.SGEdits = SGEdit.LoadAndCreateList (node, settingGroups);
                        settingGroups.ConfSGs = ConfSG.LoadAndCreateList (node, settingGroups);
                    }
                }
            }
            return settingGroups;
        }
        /**************************************************************
        * <summary>
        *  Load the SettingGroups elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of SettingGroups in scl file</param>
        * <returns>the created List of SettingGroups</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> settingGroupss = null;
            if (parentElement != null)
            {
                // Only direct SettingGroups children in the SCL namespace are loaded.
                IEnumerable<XElement> settingGroupsElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SettingGroups);

                settingGroupss = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_SettingGroups, settingGroupss, false, true);

                // create elements and append them to list
                foreach (XElement item in settingGroupsElements)
                {
                    // Loading each item also loads its SGEdit and ConfSG children.
                    SettingGroups.CreateAndAddToList(parentItem, item, settingGroupss);
                }
            }
            return settingGroupss;
        }

        #endregion List
    }
}
