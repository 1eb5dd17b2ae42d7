using System.Collections.Generic;
using System.Xml.Linq;
using NLog;


namespace SclMng.Core
{
    /******************************************************************
    * Class Text (Text)
    * <xs:element name ="Text">
    *  <xs:complexType mixed="true"/> <!-- needed to allow multi language text -->
    *   <xs:attribute name="source" type="" use="optional"/>
    * </xs:element>
    * *****************************************************************/
    public class Text : SclElement
    {
        #region SclMng Methods
        public string GetValue ()
        {
            // The element is mixed content, so this is all text joined, with markup dropped.
            return GetXElement ().Value;
        }
        public void SetValue (string s)
        {
            // Recorded through SclOperation.EChange for change tracking.
            SclOperation.EChange (Element, GetSclChangeSetValue (), GetSclChangeSetNo (), s);
        }
        #endregion

        #region Shortcut Methods
        /**************************************************************
        * Getter and setter methods for attributes and elements
        **************************************************************/
		
		public string SclAsource
		{
            // source is optional in the schema.
            get { return GetAttribute(SclDef.SCL_A_source); }
            set { SetAttribute(SclDef.SCL_A_source, value); }
		}
		#endregion Shortcut Methods

        #region Duplicate
        /**************************************************************************
        * <summary>
        *  Duplicate this Element using XElement.
        * </summary>
        *************************************************************************/
        public Text Duplicate(SclElement sclElement = null, Text reference = null, SclPosition positionReference = SclPosition.After)
        {
            Text item = null;
            SclElement parent = (sclElement == null) ? this.GetParent() : sclElement;
            if (parent != null)
            {
                // Null is returned if the target parent has no Text list declared.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_Text);
                if (list != null)
                {
                    // Deep copy, keeping mixed text and attributes.
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        item = Text.CreateAndAddToList(parent, element, list, true, reference, positionReference);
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

        public Text(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false, Text reference = null, SclPosition  positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null)?reference:referenceNoTyped, positionReference)
        {
            // Registration with the parent follows base construction; OnCreated runs last.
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
        *  Create a Text and add it to its List (if given list is not null)
        * </summary>
        * <param name="parent">Parent SCL element. Mandatory</param>
        * <param name="node">XML element used to create this Text</param>
        * <param name="texts">List where this Text has to be added</param>
        * <param name="createXElement">true if an XElement has to be created and added to XDocument tree else false</param>
        * <param name="reference">Item referenced to set the position (after, before, first of parent's List ...)</param>
        * <param name="positionReference">Type of position reference</param>
        * <param name="elementMng">if Parent is null, the element Mng is mandatory</param>
        * <returns> The created Text</returns>
        ************************************************************/
        public static Text CreateAndAddToList(SclElement parent, XElement node, List<SclElement> texts = null, bool createXElement = false
                , Text reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Text text = null;
            // Without a parent, elementMng is required or null is returned.
            SclElementMng sclElementMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclElementMng != null)
            {
                SclAttributeDefinition attributeDefinition = null;
                List<SclAttributeDefinition> attributsDefinition = new List<SclAttributeDefinition>();
                if (attributsDefinition != null)
                {
                        // source is the only declared attribute; if its definition cannot be
                        // created nothing is built.
                        attributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_source, true);
                        if (attributeDefinition != null)
                        {
                            attributsDefinition.Add(attributeDefinition);
                            text = new Text(sclElementMng, parent, node, attributsDefinition,
                        createXElement, reference, positionReference, referenceNoTyped);
                    if (text != null && texts != null)
                    {
                        if (reference != null)
                        {
                            // A reference not in the list leaves the Text out of it.
                            int index = texts.IndexOf(reference);
                            if (index != -1)
                            {
                                if (positionReference == SclPosition.After)
                                {
                                    // Example: reference at index 1 gives insertion at 2.
                                    index += 1; // insert after reference
                                }
                                texts.Insert(index, text);
                            }
                        }
                        else
						{
                            // Without a reference, positions other than After and First leave the
                            // list unchanged.
                            if (positionReference == SclPosition.After)
							{
                                texts.Add(text);

                            }
                            else if (positionReference == SclPosition.First)
							{
                                texts.Insert(0, text);

                            }
						}
                    }
                        }
                }
            }
            return text;
        }
        /**************************************************************
        * <summary>
        *  Load the Text elements contained in the parent element and create their list.
        * </summary>
        * <param name="parentElement">XElement of the parent </param>
        * <param name="parentItem">Parent of the list of Text in scl file</param>
        * <returns>the created List of Text</returns>
        ************************************************************/
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> texts = null;
            if (parentElement != null)
            {
                // Only direct Text children in the SCL namespace.
                IEnumerable<XElement> textElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Text);

                texts = new List<SclElement>();

                // Declaration of the list
                parentItem.DeclareElement(SclDef.SCL_E_Text, texts, false, true);

                // create elements and append them to list
                foreach (XElement item in textElements)
                {
                    Text.CreateAndAddToList(parentItem, item, texts);
                }
            }
            return texts;
        }

        #endregion List
    }
}
