using System.Collections.Generic;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class SetDataSetValue (SetDataSetValue)
    * <xs:element name ="SetDataSetValue">
    *  <xs:complexType>
    *   <xs:simpleContent>
    *    <xs:extension base="" >
    *    </xs:extension>
    *   </xs:simpleContent>
    *  </xs:complexType>
    * </xs:element>
    * *****************************************************************/
    public class SetDataSetValue : SclElement
    {
        #region SclMng Methods
        /// <summary>
        /// Returns the concatenated text of the wrapped XML element; for an element with no text
        /// content this is an empty string.
        /// </summary>
        public string GetValue ()
        {
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            // Goes through SclOperation.EChange so the change is recorded with this element's
            // change-set value and number instead of writing the XElement directly.
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        /// <summary>
        /// Returns null when the parent is not a Services element, since the "as" cast does not
        /// throw.
        /// </summary>
        public Services    GetServices ()
        {
            return GetParent() as Services;
        }
        #endregion

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public SetDataSetValue Duplicate(SclElement sclElement = null, SetDataSetValue reference = null, SclPosition positionReference = SclPosition.After)
        {
            SetDataSetValue item = null;
            // When no target element is given the copy goes under the same parent as this element;
            // passing another parent copies it elsewhere.
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // The parent must already have declared a SetDataSetValue list, otherwise nothing
                // is created and null is returned.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_SetDataSetValue);
                if (list != null)
                {
                    // The XElement copy constructor makes a deep copy, so the duplicate shares no
                    // XML nodes with the source.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        // createXElement is true here because the copied XElement is not yet in
                        // the document tree.
                        item = SetDataSetValue.CreateAndAddToList(parent, element, list, true, reference, positionReference);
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

        public SetDataSetValue(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, SetDataSetValue reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
            // Registering with the parent happens only after the base constructor has run, so
            // GetParent returns the parent passed in.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            // OnCreated runs last, once the element is attached to its parent.
            OnCreated(sclMng, parent, xelement);
        }
        #endregion Constructor

        #region List
        /**************************************************************
        * <summary>
        *  Create a SetDataSetValue and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this SetDataSetValue</param>
        * <param name="setDataSetValues">List where this SetDataSetValue has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created SetDataSetValue</returns>
        ************************************************************/
        public static SetDataSetValue CreateAndAddToList(SclElement parent, XElement node, List<SclElement> setDataSetValues = null, bool createXElement = false
                , SetDataSetValue reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SetDataSetValue setDataSetValue = null;
            // The manager comes from the parent when there is one; elementMng is used only for
            // parentless elements, and without either nothing is created and null is returned.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                // SetDataSetValue declares no attributes, so an empty definition list is passed.
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                    setDataSetValue = new SetDataSetValue(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                    if (setDataSetValue != null && setDataSetValues != null)
                    {
                        // With a reference, the new item goes next to it in the list; if the
                        // reference is not in the list, the item is created but not added to this
                        // list.
                        if (reference != null)
                        {
                            int index = setDataSetValues.IndexOf(reference);
                            if (index != -1)
                            {
                                if (positionReference == SclPosition.After)
                                {
                                    // Example: reference at index 2 gives insertion at 3; for any
                                    // position other than After it is inserted at 2, before the
                                    // reference.
                                    index += 1; // insert after reference
                                }
                                setDataSetValues.Insert(index, setDataSetValue);
                            }
                        }
                        else
						{
                            // Without a reference, After appends and First inserts at 0; any other
                            // position leaves the item out of the list.
                            if (positionReference == SclPosition.After)
							{
                                setDataSetValues.Add(setDataSetValue);

                            }
                            else if (positionReference == SclPosition.First)
							{
                                setDataSetValues.Insert(0, setDataSetValue);

                            }
						}
                    }
                }
            }
            return setDataSetValue;
        }
        /**************************************************************
        * <summary>
        *  Load the SetDataSetValue elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of SetDataSetValue in scl file</param>
        * <returns>the created List of SetDataSetValue</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // A null parent element yields a null list and no declaration on the parent.
            List<SclElement> setDataSetValues = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> setDataSetValueElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SetDataSetValue);

                setDataSetValues = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_SetDataSetValue, setDataSetValues, false, true);

                // create elements and append them to list
                foreach (XElement item in setDataSetValueElements)
                {
                    // No createXElement here: the loaded elements already sit in the document.
                    SetDataSetValue.CreateAndAddToList(parentItem, item, setDataSetValues);
                }
            }
            return setDataSetValues;
        }

        #endregion List
    }
}
