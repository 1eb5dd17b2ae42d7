namespace SclMng.Core
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// Defines the attributes and elements <c>Texts</c> and <c>Privates</c> and the related methods  of the SCL element <c>DO</c>.
    /// </summary>
    /// <remarks>This class has the responsibility to manage the attributes and the children elements <c>Text</c>, <c>Private</c> of the element <c>DO</c></remarks>
    public class DO : SclElement
    {
        /// <summary>
        /// Gets or sets items managed through child element 'Text'.
        /// </summary>
        private List<SclElement> Texts;

        /// <summary>
        /// Gets or sets items managed through child element 'Private'.
        /// </summary>
        private List<SclElement> Privates;
        #region Creation

        /// <summary>
        /// Called once this <see cref="SclElement"/> has been created.</summary>
        /// <param name="sclMng">SCL manager of this <see cref="SclElement"/>.</param>
        /// <param name="parent">Parent of this <see cref="SclElement"/>.</param>
        /// <param name="xelement">XML element containing the <see cref="SclElement"/> to build.</param>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }
        #endregion

        #region Build Extension

        /// <summary>
        /// Builds SCL element extensions.
        /// </summary>
        public override void BuildExtension()
        {
            // Get element DOType
            DOType doType = SCL.GetDataTypeTemplates().GetDOTypes().ToList().Find(id => id.SclAid == SclAtype);

            // Add link and reverse link to the 'DOType' element
            if (doType != null)
            {
                // The link is set only when a DOType with a matching id exists. Find takes the
                // first match if several share the id, and no link is made when type is unset or
                // unmatched.
                AddOrUpdateLinkAndReverse(doType);
            }

            // build next
            base.BuildExtension();
        }
        #endregion

        #region Get attribute (0..1)

        /// <summary>
        /// Gets the optional <c>DOType</c> element referenced by the attribute <c>type</c>.
        /// </summary>
        /// <returns> <c>DOType</c> element referenced by the attribute <c>type</c>, null if not set.</returns>
        public DOType GetLinkedDOType()
        {
            // This yields null when BuildExtension found no DOType, or when the stored link is of
            // another type.
            return (GetSclElemLink(SclDef.SCL_E_DOType) as DOType);
        }
        #endregion

        #region Property Get/Set

        /// <summary>
        /// Gets the value of this <see cref="DO"/> element.
        /// </summary>
        /// <returns>Value of this <see cref="DO"/> element.</returns>
        public string GetValue()
        {
            // The Value property concatenates every descendant text node, including the text
            // inside Text and Private children.
            return this.GetXElement().Value;
        }

        /// <summary>
        /// Sets the value of this <see cref="DO"/> element.
        /// </summary>
        /// <param name="s">Value of this <see cref="DO"/> element.</param>
        public void SetValue(string s)
        {
            // The text is passed to SclOperation.EChange along with this element's change-set
            // value and number.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Gets or sets the value of the SCL <c>accessControl</c> attribute.
        /// </summary>
        public string SclAaccessControl
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_accessControl);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_accessControl, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>desc</c> attribute.
        /// </summary>
        public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>name</c> attribute.
        /// </summary>
        public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_name, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>transient</c> attribute.
        /// </summary>
        public string SclAtransient
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_transient);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_transient, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>type</c> attribute.
        /// </summary>
        public string SclAtype
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_type);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_type, value);
            }
        }
        /// <summary>
        /// Gets the parent of type <see cref="LNodeType"/> that conatins this object.
        /// </summary>
        /// <returns><see cref="LNodeType"/> that contains this object.</returns>
        public LNodeType GetLNodeType()
        {
            // This is null when the parent is not an LNodeType or when there is no parent.
            return ((GetParent()) as LNodeType);
        }
        #endregion

        #region Texts

        #region Add

        /// <summary>
        /// Adds a new <see cref="Text"/> child instance to this <see cref="DO"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Text"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Text"/> element.</returns>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // The node is inserted into the XML (createXElement true) and into Texts at the
            // position given by reference and positionReference.
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Text"/> child element from this <see cref="DO"/> element.
        /// </summary>
        /// <param name="text">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveText(Text text)
        {
            // The entry is removed from Texts before the XML child is detached; removing an
            // unknown item is a no-op for the list.
            this.Texts.Remove(text);
            SclElement parent = GetParent();

            return RemoveChild(text);
        }
        #endregion

        #endregion

        #region Privates

        #region Add

        /// <summary>
        /// Adds a new <see cref="Private"/> child instance to this <see cref="DO"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Private"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Private"/> element.</returns>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // The private is created with createXElement true, so it is written into this DO's XML
            // as well as into Privates.
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Private"/> child element from this <see cref="DO"/> element.
        /// </summary>
        /// <param name="private">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemovePrivate(Private @private)
        {
            // Privates is kept in step with the XML by removing the entry before RemoveChild
            // detaches the node.
            this.Privates.Remove(@private);
            SclElement parent = GetParent();

            return RemoveChild(@private);
        }
        #endregion

        #endregion

        #region Get methods
        /// <summary>
        /// Returns the Text child only when there is exactly one. With none or with several it
        /// returns null. It requires Texts to have been loaded by CreateAndAddToList.
        /// </summary>
        public Text GetText()
        {
            Text _res = null;
            if (this.Texts.Count == 1)
            {
               _res = this.Texts.First() as Text;
            }
            return _res;
        }

        /// <summary>
        /// Gets the list of SCL element <c>Private</c> of this <see cref="DO"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="Private"/>.</returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // The returned collection is a copy, so later changes to Privates do not show in it.
            List<Private> pList = new List<Private>();
            foreach (SclElement scl in this.Privates)
            {
                // Items that are not Private come out as null entries instead of being dropped.
                pList.Add(scl as Private);
            }

            return pList.AsReadOnly();
        }
        #endregion

        #region Create element and map on XML (typed API)
        /// <summary>
        /// Duplicate this <see cref="DO"/> instance in the parent list.
        /// </summary>
        /// <returns>The duplicated element.</returns>
        public DO Duplicate(SclElement sclElement = null, DO reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            // This stays null when there is no parent or no declared DO list, and the caller gets
            // null.
            DO DORef = null;

            // calculate the parent element
            SclElement sclElementParent = sclElement == null ? GetParent() : sclElement;

            // An explicit sclElement picks the list that receives the copy; otherwise the current
            // parent's DO list is used.
            if (sclElementParent != null)
            {
                // Get the generic list of children.
                List<SclElement> lChildElement = sclElementParent.GetList(SclDef.SCL_E_DO);

                // The list exists only if DeclareElement registered SCL_E_DO on that parent.
                if (lChildElement != null)
                {
                    // Duplicate child element of this item
                    XElement ce = new XElement(GetXElement());

                    // new XElement(existing) clones deeply, including the type attribute and all
                    // Text and Private children.
                    if (ce != null)
                    {
                        // Create and add child element
                        DORef = DO.CreateAndAddToList(sclElementParent, ce, lChildElement, true, reference, positionReference);
                    }
                }
            }

            // return the element
            return DORef;
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="DO"/> class.
        /// </summary>
        /// <param name="sclMng">SCL Manager instance.</param>
        /// <param name="parent">Parent <see cref="SclElement"/> instance.</param>
        /// <param name="xelement">Related XElement instance.</param>
        /// <param name="sclAttributeDefinition">List of attribute definitions. Used to instantiate the SclAttribute child element.</param>    
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet).</param>
        /// <param name="reference">SclElement reference relative to the position.</param>
        /// <param name="positionReference">Indicates where the element will be created (before, after or first/last depending of the type).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        public DO(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DO reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null ? reference : referenceNoTyped), positionReference)
        {
            // add to parent
            if (parent != null)
            {
                // The child registers itself with its parent before list placement and child
                // loading happen in CreateAndAddToList.
                GetParent().AddChild(this);
            }

            // call child specific code
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region Create

        /// <summary>
        /// Creates a <see cref="DO"/> instance and its children and adds it to the list.
        /// </summary>
        /// <param name="parent">Parent <see cref="SclElement"/> of on the instance DO</param>
        /// <param name="node">XML element containing the data of the inserted <see cref="DO"/></param>
        /// <param name="dOs">list where the <see cref="DO"/> shall be added</param>
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet)</param>
        /// <param name="reference">Reference <see cref="DO"/> for the insertion position</param>
        /// <param name="positionReference">Insertion position relative to reference (before or after or first)</param>
        /// <param name="elementMng">SCL element manager</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        /// <returns>the created <see cref="DO"/> instance</returns>
        public static DO CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dOs = null, bool createXElement = false, DO reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            // The result stays null when neither parent nor elementMng supplies a manager.
            DO doresult = null;

            // get the SCL manager
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // instantiate the attribute definition of the element SclAttribute of an element DO: SclAttribute
                SclAttributeDefinition sadSclAttributes = null;
                // The attribute definitions are accessControl, desc, name, transient and type,
                // added in that order; each one is created only after the previous one succeeds.
                List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();

                if (sclAttributeDefinition != null)
                {
                    sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_accessControl, true, null);

                    if (sadSclAttributes != null)
                    {
                        sclAttributeDefinition.Add(sadSclAttributes);

                        sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);

                        if (sadSclAttributes != null)
                        {
                            sclAttributeDefinition.Add(sadSclAttributes);

                            sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);

                            if (sadSclAttributes != null)
                            {
                                sclAttributeDefinition.Add(sadSclAttributes);

                                sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_transient, true, null);

                                if (sadSclAttributes != null)
                                {
                                    sclAttributeDefinition.Add(sadSclAttributes);

                                    sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_type, true, null);

                                    if (sadSclAttributes != null)
                                    {
                                        sclAttributeDefinition.Add(sadSclAttributes);

                                        // instantiate the element DO: DO
                                        doresult = new DO(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);

                                        // At this point the DO is already attached to its parent;
                                        // what follows decides its place in dOs and loads Text and
                                        // Private.
                                        if (doresult != null)
                                        {
                                            // add 'DO' instance to the list
                                            if (dOs != null)
                                            {
                                                // The index is taken from the reference. For
                                                // example, with the reference at 0, After inserts at
                                                // 1, and any other position inserts at 0, ahead of
                                                // it.
                                                if (reference != null)
                                                {
                                                    int index = dOs.IndexOf(reference);
                                                    // If the reference is absent from dOs, the new DO is
                                                    // left out of the list but stays attached to the
                                                    // parent.
                                                    if (index != -1)
                                                    {
                                                        if (positionReference == SclPosition.After) index++;
                                                        dOs.Insert(index, doresult);
                                                    }
                                                }
                                                else
                                                {
                                                    // Without a reference, After appends and First
                                                    // inserts at 0; other positions do not add it to
                                                    // dOs.
                                                    if (positionReference == SclPosition.After) dOs.Add(doresult);
                                                    else if (positionReference == SclPosition.First) dOs.Insert(0, doresult);
                                                }
                                            }

                                            // add the 'Text' child element to the current element
                                            doresult.Texts = Text.LoadAndCreateList(node, doresult);
                                            // add the 'Private' child element to the current element
                                            doresult.Privates = Private.LoadAndCreateList(node, doresult);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return doresult;
        }
        #endregion


        #region Load

        /// <summary>
        /// Creates an instance of each node in the <c>DO</c> of the parentElement
        /// </summary>
        /// <param name="parentElement">Parent XElement</param>
        /// <param name="parentItem">Parent <see cref="SclElement"/></param>
        /// <returns>List of <see cref="SclElement"/> containing the instances created.</returns> 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // A null parentElement returns null and declares nothing on parentItem.
            List<SclElement> oItems = null;

            if (parentElement != null)
            {
                // fill list with list of child node
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DO);

                // An empty but declared list is kept even when there are no DO nodes, so
                // GetList(SCL_E_DO) still finds it.
                oItems = new List<SclElement>();

                // declare the list within the parent item
                parentItem.DeclareElement(SclDef.SCL_E_DO, oItems);

                // iterate to fill list of children
                foreach (XElement xml in nodes)
                {
                    // Each DO is appended in document order because reference is null and the
                    // position defaults to After.
                    DO.CreateAndAddToList(parentItem, xml, oItems);
                }
            }

            // The list returned here is the same instance that was declared on parentItem.
            return oItems;
        }
        #endregion

    }
}
