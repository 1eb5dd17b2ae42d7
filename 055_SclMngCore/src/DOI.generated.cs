namespace SclMng.Core
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// Defines the attributes and elements <c>Texts</c>, <c>Privates</c>, <c>SDIs</c> and <c>DAIs</c> and the related methods  of the SCL element <c>DOI</c>.
    /// </summary>
    /// <remarks>This class has the responsibility to manage the attributes and the children elements <c>Text</c>, <c>Private</c>, <c>SDI</c>, <c>DAI</c> of the element <c>DOI</c></remarks>
    public class DOI : SclElement
    {
        /// <summary>
        /// Gets or sets items managed through child element 'Text'.
        /// </summary>
        private List<SclElement> Texts;

        /// <summary>
        /// Gets or sets items managed through child element 'Private'.
        /// </summary>
        private List<SclElement> Privates;

        /// <summary>
        /// Gets or sets items managed through child element 'SDI'.
        /// </summary>
        private List<SclElement> SDIs;

        /// <summary>
        /// Gets or sets items managed through child element 'DAI'.
        /// </summary>
        private List<SclElement> DAIs;
        #region Creation

        /// <summary>
        /// Called once this <see cref="SclElement"/> has been created.</summary>
        /// <param name="sclMng">SCL manager of this <see cref="SclElement"/>.</param>
        /// <param name="parent">Parent of this <see cref="SclElement"/>.</param>
        /// <param name="xelement">XML element containing the <see cref="SclElement"/> to build.</param>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }

        /// <summary>
        /// Creation of an XElement being a <c>Doi</c> element.
        /// </summary>
        /// <param name="name">Value for <c>name</c> attribute.</param>
        /// <returns>XElement containing the <c>Doi</c> element.</returns>
        public static XElement Create(string name)
        {
            // Only the name attribute is set; every other attribute and child is added afterwards.
            return new XElement(SclDef.ns_scl + SclDef.SCL_E_DOI,
                new XAttribute(SclDef.SCL_A_name, name));
        }
        #endregion
        #region Create and Add child object

        /// <summary>
        /// Creates and adds a new <see cref="SDI"/> element as a child to this <see cref="DOI"/> instance.
        /// </summary>
        /// <param name="name">Value of the name attribute</param>
        /// <param name="reference">Reference <see cref="SDI"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <returns>The created <see cref="SDI"/>.</returns>
        public SDI AddSDI(string name, SDI reference = null, SclPosition positionReference = SclPosition.After)
        {
            // This builds a bare SDI node with only a name; CreateAndAddToList then inserts it
            // into the XML and into SDIs.
            XElement node = SDI.Create(name);

            return SDI.CreateAndAddToList(this, node, this.SDIs, true, reference, positionReference);
        }
        /// <summary>
        /// Creates and adds a new <see cref="DAI"/> element as a child to this <see cref="DOI"/> instance.
        /// </summary>
        /// <param name="name">Value of the name attribute</param>
        /// <param name="reference">Reference <see cref="DAI"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <returns>The created <see cref="DAI"/>.</returns>
        public DAI AddDAI(string name, DAI reference = null, SclPosition positionReference = SclPosition.After)
        {
            // This builds a DAI node holding only its name and passes it on to be inserted into
            // the XML and into DAIs.
            XElement node = DAI.Create(name);

            return DAI.CreateAndAddToList(this, node, this.DAIs, true, reference, positionReference);
        }
        /// <summary>
        /// Gets the value of this <see cref="DOI"/> element.
        /// </summary>
        /// <returns>Value of this <see cref="DOI"/> element.</returns>
        public string GetValue()
        {
            // XElement.Value includes the text of all descendants, which means nested SDI, DAI and
            // Val content as well.
            return this.GetXElement().Value;
        }

        /// <summary>
        /// Sets the value of this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="s">Value of this <see cref="DOI"/> element.</param>
        public void SetValue(string s)
        {
            // The text is routed through SclOperation.EChange with the change-set value and number
            // instead of being set on the XElement directly.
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
        /// Gets or sets the value of the SCL <c>ix</c> attribute.
        /// </summary>
        public string SclAix
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ix);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ix, value);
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
        #endregion

        #region Texts

        #region Add

        /// <summary>
        /// Adds a new <see cref="Text"/> child instance to this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Text"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Text"/> element.</returns>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Because createXElement is true, the node is placed in this DOI's XML as well as in
            // Texts.
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Text"/> child element from this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="text">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveText(Text text)
        {
            // The Texts entry is dropped first, and an unknown item leaves the list unchanged;
            // RemoveChild then detaches the XML node.
            this.Texts.Remove(text);
            SclElement parent = GetParent();

            return RemoveChild(text);
        }
        #endregion

        #endregion

        #region Privates

        #region Add

        /// <summary>
        /// Adds a new <see cref="Private"/> child instance to this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Private"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Private"/> element.</returns>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // The private is written into the XML and into Privates at the requested position.
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Private"/> child element from this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="private">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemovePrivate(Private @private)
        {
            // The entry leaves Privates before the XML node is detached by RemoveChild.
            this.Privates.Remove(@private);
            SclElement parent = GetParent();

            return RemoveChild(@private);
        }
        #endregion

        #endregion

        #region SDIs

        #region Add

        /// <summary>
        /// Adds a new <see cref="SDI"/> child instance to this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="SDI"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="SDI"/> element.</returns>
        public SDI AddSDI(XElement node, SDI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // This overload takes a prepared node, whereas AddSDI(string) builds one from a name.
            return SDI.CreateAndAddToList(this, node, this.SDIs, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="SDI"/> child element from this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="sDI">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveSDI(SDI sDI)
        {
            // The entry is removed from SDIs before RemoveChild returns the detached node.
            this.SDIs.Remove(sDI);
            SclElement parent = GetParent();

            return RemoveChild(sDI);
        }
        #endregion

        #endregion

        #region DAIs

        #region Add

        /// <summary>
        /// Adds a new <see cref="DAI"/> child instance to this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="DAI"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="DAI"/> element.</returns>
        public DAI AddDAI(XElement node, DAI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // This overload takes a prepared node, so it may already carry attributes and
            // children, which are loaded as typed objects.
            return DAI.CreateAndAddToList(this, node, this.DAIs, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="DAI"/> child element from this <see cref="DOI"/> element.
        /// </summary>
        /// <param name="dAI">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveDAI(DAI dAI)
        {
            // The entry is removed from DAIs before the XML node is detached and returned.
            this.DAIs.Remove(dAI);
            SclElement parent = GetParent();

            return RemoveChild(dAI);
        }
        #endregion

        #endregion

        #region Get methods
        /// <summary>
        /// Returns the Text child only when exactly one exists; with zero or several it returns
        /// null. It requires Texts to have been filled by CreateAndAddToList.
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
        /// Gets the list of SCL element <c>Private</c> of this <see cref="DOI"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="Private"/>.</returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // This is a snapshot copy of Privates; entries that are not Private become null.
            List<Private> pList = new List<Private>();
            foreach (SclElement scl in this.Privates)
            {
                pList.Add(scl as Private);
            }

            return pList.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of SCL element <c>SDI</c> of this <see cref="DOI"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="SDI"/>.</returns>
        public ReadOnlyCollection<SDI> GetSDIs()
        {
            // The SDIs are copied into a new list, so the read-only result does not follow later
            // additions.
            List<SDI> pList = new List<SDI>();
            foreach (SclElement scl in this.SDIs)
            {
                pList.Add(scl as SDI);
            }

            return pList.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of SCL element <c>DAI</c> of this <see cref="DOI"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="DAI"/>.</returns>
        public ReadOnlyCollection<DAI> GetDAIs()
        {
            // Each entry is cast to DAI; a non-DAI entry would appear as null at the same index.
            List<DAI> pList = new List<DAI>();
            foreach (SclElement scl in this.DAIs)
            {
                pList.Add(scl as DAI);
            }

            return pList.AsReadOnly();
        }
        #endregion

        #region Create element and map on XML (typed API)
        /// <summary>
        /// Duplicate this <see cref="DOI"/> instance in the parent list.
        /// </summary>
        /// <returns>The duplicated element.</returns>
        public DOI Duplicate(SclElement sclElement = null, DOI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            // The result is null when there is no parent or the parent has not declared a DOI
            // list.
            DOI DOIRef = null;

            // calculate the parent element
            SclElement sclElementParent = sclElement == null ? GetParent() : sclElement;

            // An explicit sclElement chooses whose DOI list receives the copy; when it is null,
            // the current parent is used.
            if (sclElementParent != null)
            {
                // Get the generic list of children.
                List<SclElement> lChildElement = sclElementParent.GetList(SclDef.SCL_E_DOI);

                // Only a parent that ran DeclareElement for SCL_E_DOI returns a list here.
                if (lChildElement != null)
                {
                    // Duplicate child element of this item
                    XElement ce = new XElement(GetXElement());

                    // The deep copy brings along every SDI and DAI beneath it, and these are
                    // rebuilt as typed objects when the copy is loaded.
                    if (ce != null)
                    {
                        // Create and add child element
                        DOIRef = DOI.CreateAndAddToList(sclElementParent, ce, lChildElement, true, reference, positionReference);
                    }
                }
            }

            // return the element
            return DOIRef;
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="DOI"/> class.
        /// </summary>
        /// <param name="sclMng">SCL Manager instance.</param>
        /// <param name="parent">Parent <see cref="SclElement"/> instance.</param>
        /// <param name="xelement">Related XElement instance.</param>
        /// <param name="sclAttributeDefinition">List of attribute definitions. Used to instantiate the SclAttribute child element.</param>    
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet).</param>
        /// <param name="reference">SclElement reference relative to the position.</param>
        /// <param name="positionReference">Indicates where the element will be created (before, after or first/last depending of the type).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        public DOI(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DOI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null ? reference : referenceNoTyped), positionReference)
        {
            // add to parent
            if (parent != null)
            {
                // The parent learns about this child before its typed list position and its own
                // children are set up.
                GetParent().AddChild(this);
            }

            // call child specific code
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region Create

        /// <summary>
        /// Creates a <see cref="DOI"/> instance and its children and adds it to the list.
        /// </summary>
        /// <param name="parent">Parent <see cref="SclElement"/> of on the instance DOI</param>
        /// <param name="node">XML element containing the data of the inserted <see cref="DOI"/></param>
        /// <param name="dOIs">list where the <see cref="DOI"/> shall be added</param>
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet)</param>
        /// <param name="reference">Reference <see cref="DOI"/> for the insertion position</param>
        /// <param name="positionReference">Insertion position relative to reference (before or after or first)</param>
        /// <param name="elementMng">SCL element manager</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        /// <returns>the created <see cref="DOI"/> instance</returns>
        public static DOI CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dOIs = null, bool createXElement = false, DOI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            // The result is null when neither the parent nor elementMng gives a manager.
            DOI doiresult = null;

            // get the SCL manager
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // instantiate the attribute definition of the element SclAttribute of an element DOI: SclAttribute
                SclAttributeDefinition sadSclAttributes = null;
                // The attribute definitions are accessControl, desc, ix and name, added in that
                // order; each one depends on the previous Create succeeding.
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

                            sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_ix, true, null);

                            if (sadSclAttributes != null)
                            {
                                sclAttributeDefinition.Add(sadSclAttributes);

                                sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);

                                if (sadSclAttributes != null)
                                {
                                    sclAttributeDefinition.Add(sadSclAttributes);

                                    // instantiate the element DOI: DOI
                                    doiresult = new DOI(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);

                                    // The DOI already exists and is attached to its parent here;
                                    // the rest positions it and loads Text, Private, SDI and DAI
                                    // children.
                                    if (doiresult != null)
                                    {
                                        // add 'DOI' instance to the list
                                        if (dOIs != null)
                                        {
                                            // The position is relative to the reference. For
                                            // example, with the reference at 1, After gives index
                                            // 2, and any other position gives 1.
                                            if (reference != null)
                                            {
                                                int index = dOIs.IndexOf(reference);
                                                // A reference missing from dOIs means the new DOI is
                                                // not placed in the list, although it stays attached
                                                // to the parent.
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclPosition.After) index++;
                                                    dOIs.Insert(index, doiresult);
                                                }
                                            }
                                            else
                                            {
                                                // Without a reference, only After and First add the
                                                // DOI to dOIs.
                                                if (positionReference == SclPosition.After) dOIs.Add(doiresult);
                                                else if (positionReference == SclPosition.First) dOIs.Insert(0, doiresult);
                                            }
                                        }

                                        // add the 'Text' child element to the current element
                                        doiresult.Texts = Text.LoadAndCreateList(node, doiresult);
                                        // add the 'Private' child element to the current element
                                        doiresult.Privates = Private.LoadAndCreateList(node, doiresult);
                                        // add the 'SDI' child element to the current element
                                        doiresult.SDIs = SDI.LoadAndCreateList(node, doiresult);
                                        // add the 'DAI' child element to the current element
                                        doiresult.DAIs = DAI.LoadAndCreateList(node, doiresult);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return doiresult;
        }
        #endregion


        #region Load

        /// <summary>
        /// Creates an instance of each node in the <c>DOI</c> of the parentElement
        /// </summary>
        /// <param name="parentElement">Parent XElement</param>
        /// <param name="parentItem">Parent <see cref="SclElement"/></param>
        /// <returns>List of <see cref="SclElement"/> containing the instances created.</returns> 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // This returns null for a null parentElement, and no list is declared in that case.
            List<SclElement> oItems = null;

            if (parentElement != null)
            {
                // fill list with list of child node
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DOI);

                // The list is declared even when there are no DOI nodes, so later duplicates have
                // a target list.
                oItems = new List<SclElement>();

                // declare the list within the parent item
                parentItem.DeclareElement(SclDef.SCL_E_DOI, oItems);

                // iterate to fill list of children
                foreach (XElement xml in nodes)
                {
                    // Each DOI is appended in document order into the list declared on parentItem.
                    DOI.CreateAndAddToList(parentItem, xml, oItems);
                }
            }

            // This is the same list instance registered on parentItem under SCL_E_DOI.
            return oItems;
        }
        #endregion

    }
}
