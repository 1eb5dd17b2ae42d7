using System.Collections.Generic;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class TimerActivatedControl (TimerActivatedControl)
    * <xs:element name ="TimerActivatedControl">
    *  <xs:complexType>
    *   <xs:simpleContent>
    *    <xs:extension base="" >
    *    </xs:extension>
    *   </xs:simpleContent>
    *  </xs:complexType>
    * </xs:element>
    * *****************************************************************/
    public class TimerActivatedControl : SclElement
    {
        #region SclMng Methods
        public string GetValue ()
        {
            // Returns the element's text content, empty if it has none.
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            // Routed through SclOperation.EChange so the edit is tracked.
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        public Services    GetServices ()
        {
            // Null when the parent is not Services.
            return GetParent() as Services;
        }
        #endregion

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public TimerActivatedControl Duplicate(SclElement sclElement = null, TimerActivatedControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            TimerActivatedControl item = null;
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // Null if the target parent has not declared this list.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_TimerActivatedControl);
                if (list != null)
                {
                    // Deep XML copy; createXElement below places it in the tree.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        item = TimerActivatedControl.CreateAndAddToList(parent, element, list, true, reference, positionReference);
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

        public TimerActivatedControl(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, TimerActivatedControl reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                // Added to the parent after base construction.
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion Constructor

        #region List
        /**************************************************************
        * <summary>
        *  Create a TimerActivatedControl and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this TimerActivatedControl</param>
        * <param name="timerActivatedControls">List where this TimerActivatedControl has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created TimerActivatedControl</returns>
        ************************************************************/
        public static TimerActivatedControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> timerActivatedControls = null, bool createXElement = false
                , TimerActivatedControl reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            TimerActivatedControl timerActivatedControl = null;
            // Without a parent, elementMng must be given.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                // No attributes are declared for this element.
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                    timerActivatedControl = new TimerActivatedControl(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                    if (timerActivatedControl != null && timerActivatedControls != null)
                    {
                        if (reference != null)
                        {
                            // The item is not listed if the reference is absent from the list.
                            int index = timerActivatedControls.IndexOf(reference);
                            if (index != -1)
                            {
                                if (positionReference == SclPosition.After)
                                {
                                    // Example: reference at 3 gives insertion at 4; otherwise it
                                    // goes before the reference.
                                    index += 1; // insert after reference
                                }
                                timerActivatedControls.Insert(index, timerActivatedControl);
                            }
                        }
                        else
						{
                            // Without a reference, only After and First place the item.
                            if (positionReference == SclPosition.After)
							{
                                timerActivatedControls.Add(timerActivatedControl);

                            }
                            else if (positionReference == SclPosition.First)
							{
                                timerActivatedControls.Insert(0, timerActivatedControl);

                            }
						}
                    }
                }
            }
            return timerActivatedControl;
        }
        /**************************************************************
        * <summary>
        *  Load the TimerActivatedControl elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of TimerActivatedControl in scl file</param>
        * <returns>the created List of TimerActivatedControl</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> timerActivatedControls = null;
            if (parentElement != null)
            {
                // Direct children in the SCL namespace only, in document order.
                IEnumerable<XElement> timerActivatedControlElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_TimerActivatedControl);

                timerActivatedControls = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_TimerActivatedControl, timerActivatedControls, false, true);

                // create elements and append them to list
                foreach (XElement item in timerActivatedControlElements)
                {
                    TimerActivatedControl.CreateAndAddToList(parentItem, item, timerActivatedControls);
                }
            }
            return timerActivatedControls;
        }

        #endregion List
    }
}
