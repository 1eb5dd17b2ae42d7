using System.Collections.Generic;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class TrgOps (TrgOps)
    * <xs:element name ="TrgOps">
    *  <xs:complexType>
    *   <xs:attribute name="dchg" type="xs:boolean" use="optional"/> <!-- Description:  Trigger option starting conditions, data-change -->
    *   <xs:attribute name="qchg" type="xs:boolean" use="optional"/> <!-- Description:  Trigger option starting conditions, quality-change -->
    *   <xs:attribute name="dupd" type="xs:boolean" use="optional"/> <!-- Description:  Trigger option for cyclic report depending on data value update -->
    *   <xs:attribute name="period" type="xs:unsignedInt" use="optional"/>  <!-- Description:  Trigger option for cyclic report with the defined time interval -->
    *   <xs:attribute name="gi" type="xs:boolean"/>  <!-- Description:  Trigger option for performing a general interrogation by report service -->
    *  </xs:complexType>
    * </xs:element>
    * *****************************************************************/
    public class TrgOps : SclElement
    {
        #region Attributes
        /**************************************************************
        * Attributes
        *************************************************************/
		#endregion Attributes

        #region SclMng Methods
        public string GetValue ()
        {
            // Returns concatenated text content; TrgOps normally holds only attributes, so this is
            // usually empty.
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            // Tracked change through SclOperation.EChange.
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        #endregion

        #region Shortcut Methods
        /**************************************************************
        * Getter and setter methods for attributes and elements
        **************************************************************/
		
		public string SclAdchg
		{
            // dchg is a schema boolean but stored as its raw string, with no check on its value.
            get { return GetAttribute(SclDef.SCL_A_dchg); }
            set { SetAttribute(SclDef.SCL_A_dchg, value); }
		}
		
		public string SclAdupd
		{
            get { return GetAttribute(SclDef.SCL_A_dupd); }
            set { SetAttribute(SclDef.SCL_A_dupd, value); }
		}
		
		/// <summary>
		/// gi is a schema boolean held as a string.
		/// </summary>
		public string SclAgi
		{
            get { return GetAttribute(SclDef.SCL_A_gi); }
            set { SetAttribute(SclDef.SCL_A_gi, value); }
		}
		
		/// <summary>
		/// period is an unsigned int in the schema, kept as a string without range checking.
		/// </summary>
		public string SclAperiod
		{
            get { return GetAttribute(SclDef.SCL_A_period); }
            set { SetAttribute(SclDef.SCL_A_period, value); }
		}
		
		public string SclAqchg
		{
            get { return GetAttribute(SclDef.SCL_A_qchg); }
            set { SetAttribute(SclDef.SCL_A_qchg, value); }
		}
		#endregion Shortcut Methods

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public TrgOps Duplicate(SclElement sclElement = null, TrgOps reference = null, SclPosition positionReference = SclPosition.After)
        {
            TrgOps item = null;
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // Null if the target parent has no TrgOps list.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_TrgOps);
                if (list != null)
                {
                    // Deep copy of the element and its attributes.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        item = TrgOps.CreateAndAddToList(parent, element, list, true, reference, positionReference);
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

        public TrgOps(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, TrgOps reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                // Registered with the parent after base construction; OnCreated follows.
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion Constructor

        #region List
        /**************************************************************
        * <summary>
        *  Create a TrgOps and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this TrgOps</param>
        * <param name="trgOpss">List where this TrgOps has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created TrgOps</returns>
        ************************************************************/
        public static TrgOps CreateAndAddToList(SclElement parent, XElement node, List<SclElement> trgOpss = null, bool createXElement = false
                , TrgOps reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            TrgOps trgOps = null;
            // Without a parent, elementMng is mandatory.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                SclAttributeDefinition attributeDefinition = null;
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                        // Definitions are added in alphabetical order: dchg, dupd, gi, period,
                        // qchg; a null from any Create stops creation and null is returned.
                        attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_dchg, true);
                        if (attributeDefinition != null)
                        {
                            attributsDefinition.Add(attributeDefinition);
                            attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_dupd, true);
                            if (attributeDefinition != null)
                            {
                                attributsDefinition.Add(attributeDefinition);
                                attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_gi, true);
                                if (attributeDefinition != null)
                                {
                                    attributsDefinition.Add(attributeDefinition);
                                    attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_period, true);
                                    if (attributeDefinition != null)
                                    {
                                        attributsDefinition.Add(attributeDefinition);
                                        attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_qchg, true);
                                        if (attributeDefinition != null)
                                        {
                                            attributsDefinition.Add(attributeDefinition);
                                            trgOps = new TrgOps(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                            if (trgOps != null && trgOpss != null)
                            {
                                if (reference != null)
                                {
                                    // A reference not in the list means no insertion.
                                    int index = trgOpss.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                        {
                                            // Example: reference at index 0 gives insertion at 1.
                                            index += 1; // insert after reference
                                        }
                                        trgOpss.Insert(index, trgOps);
                                    }
                                }
                                else
                                {
                                    // Without a reference, only After appends and First inserts at
                                    // 0.
                                    if (positionReference == SclPosition.After)
                                    {
                                        trgOpss.Add(trgOps);

                                    }
                                    else if (positionReference == SclPosition.First)
                                    {
                                        trgOpss.Insert(0, trgOps);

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
            return trgOps;
        }
        /**************************************************************
        * <summary>
        *  Load the TrgOps elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of TrgOps in scl file</param>
        * <returns>the created List of TrgOps</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> trgOpss = null;
            if (parentElement != null)
            {
                // Only direct TrgOps children in the SCL namespace.
                IEnumerable<XElement> trgOpsElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_TrgOps);

                trgOpss = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_TrgOps, trgOpss, false, true);

                // create elements and append them to list
                foreach (XElement item in trgOpsElements)
                {
                    TrgOps.CreateAndAddToList(parentItem, item, trgOpss);
                }
            }
            return trgOpss;
        }

        #endregion List
    }
}
