namespace SclMng.Core
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// Defines the attributes and elements <c>Texts</c>, <c>Privates</c> and <c>Vals</c> and the related methods  of the SCL element <c>DAI</c>.
    /// </summary>
    /// <remarks>This class has the responsibility to manage the attributes and the children elements <c>Text</c>, <c>Private</c>, <c>Val</c> of the element <c>DAI</c></remarks>
    public class DAI : SclElement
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
        /// Gets or sets items managed through child element 'Val'.
        /// </summary>
        private List<SclElement> Vals;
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
        /// Creation of an XElement being a <c>DAI</c> element.
        /// </summary>
        /// <param name="name">Value for <c>name</c> attribute.</param>
        /// <returns>XElement containing the <c>DAI</c> element.</returns>
        public static XElement Create(string name)
        {
            // The name is the only attribute set; every other attribute and all children are added
            // later through the typed API or the setters.
            return new XElement(SclDef.ns_scl + SclDef.SCL_E_DAI,
                new XAttribute(SclDef.SCL_A_name, name));
        }
        #endregion

        #region Property Get/Set

        /// <summary>
        /// Gets the value of this <see cref="DAI"/> element.
        /// </summary>
        /// <returns>Value of this <see cref="DAI"/> element.</returns>
        public string GetValue()
        {
            // XElement.Value joins the text of all descendant nodes, so this also includes the
            // text of any Val, Text or Private children, not only this element's own text.
            return this.GetXElement().Value;
        }

        /// <summary>
        /// Sets the value of this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="s">Value of this <see cref="DAI"/> element.</param>
        public void SetValue(string s)
        {
            // The new text goes through SclOperation.EChange together with the change-set value
            // and number, rather than being written to the XElement directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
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

        /// <summary>
        /// Gets or sets the value of the SCL <c>sAddr</c> attribute.
        /// </summary>
        public string SclAsAddr
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_sAddr);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_sAddr, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>valImport</c> attribute.
        /// </summary>
        public string SclAvalImport
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valImport);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_valImport, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of the SCL <c>valKind</c> attribute.
        /// </summary>
        public string SclAvalKind
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_valKind);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_valKind, value);
            }
        }
        #endregion

        #region Texts

        #region Add

        /// <summary>
        /// Adds a new <see cref="Text"/> child instance to this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Text"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Text"/> element.</returns>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Passing true as createXElement makes the base constructor place the node into this
            // element's XML as well as into the Texts list.
            return Text.CreateAndAddToList(this, node, this.Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Text"/> child element from this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="text">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveText(Text text)
        {
            // The typed list is updated before RemoveChild so that the list never holds an entry
            // for a node that is already detached; if text is not in the list, List.Remove simply
            // returns false.
            this.Texts.Remove(text);
            SclElement parent = GetParent();

            // The XElement returned here is the detached node, so a caller can re-insert it
            // elsewhere.
            return RemoveChild(text);
        }
        #endregion

        #endregion

        #region Privates

        #region Add

        /// <summary>
        /// Adds a new <see cref="Private"/> child instance to this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Private"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Private"/> element.</returns>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Private"/> child element from this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="private">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemovePrivate(Private @private)
        {
            // The private is taken out of the Privates list first; removing an entry that is
            // absent leaves the list unchanged.
            this.Privates.Remove(@private);
            SclElement parent = GetParent();

            return RemoveChild(@private);
        }
        #endregion

        #endregion

        #region Vals

        #region Add

        /// <summary>
        /// Adds a new <see cref="Val"/> child instance to this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="node">XElement containing the child element to add.</param>
        /// <param name="reference">Reference <see cref="Val"/> for the insertion position.</param>
        /// <param name="positionReference"> Insertion position relative to <c>reference</c> (before, after or first).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param> 
        /// <returns>The added <see cref="Val"/> element.</returns>
        public Val AddVal(XElement node, Val reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Val.CreateAndAddToList(this, node, this.Vals, true, reference, positionReference, null, referenceNoTyped);
        }
        #endregion

        #region Remove

        /// <summary>
        /// Removes a <see cref="Val"/> child element from this <see cref="DAI"/> element.
        /// </summary>
        /// <param name="val">element to remove</param>
        /// <returns>The removed XElement.</returns>
        public XElement RemoveVal(Val val)
        {
            // The val is taken out of the Vals list first and then detached from the XML through
            // RemoveChild.
            this.Vals.Remove(val);
            SclElement parent = GetParent();

            return RemoveChild(val);
        }
        #endregion

        #endregion

        #region Get methods
        /// <summary>
        /// Returns the single Text child. It returns null when there are none and also when there
        /// are several, since more than one Text is not treated as one value. Texts is filled by
        /// CreateAndAddToList, so this requires an instance built from a non-null node.
        /// </summary>
        public Text GetText()
        {
            Text _res = null;
            // Count 1 is the only case mapped to a result; 0 or 2 and above both give null.
            if (this.Texts.Count == 1)
            {
               _res = this.Texts.First() as Text;
            }
            return _res;
        }

        /// <summary>
        /// Gets the list of SCL element <c>Private</c> of this <see cref="DAI"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="Private"/>.</returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // A fresh list is built each time, so the returned collection does not change when
            // Privates changes later.
            List<Private> pList = new List<Private>();
            foreach (SclElement scl in this.Privates)
            {
                // The as cast yields a null entry for any item that is not a Private, so the
                // result keeps the same count and order as Privates.
                pList.Add(scl as Private);
            }

            return pList.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of SCL element <c>Val</c> of this <see cref="DAI"/> element.
        /// </summary>
        /// <returns>Returns the list of <see cref="Val"/>.</returns>
        public ReadOnlyCollection<Val> GetVals()
        {
            // This is a snapshot copy; entries added or removed after the call are not reflected
            // in it.
            List<Val> vList = new List<Val>();
            foreach (SclElement scl in this.Vals)
            {
                // Entries that are not Val instances become null rather than being skipped, which
                // keeps the indexes aligned with Vals.
                vList.Add(scl as Val);
            }

            return vList.AsReadOnly();
        }
        #endregion

        #region Create element and map on XML (typed API)
        /// <summary>
        /// Duplicate this <see cref="DAI"/> instance in the parent list.
        /// </summary>
        /// <returns>The duplicated element.</returns>
        public DAI Duplicate(SclElement sclElement = null, DAI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            // The method stays null when there is no parent or the parent has no declared DAI
            // list, so callers must check the result.
            DAI DAIRef = null;

            // calculate the parent element
            SclElement sclElementParent = sclElement == null ? GetParent() : sclElement;

            // When sclElement is null the copy goes into the current parent's DAI list.
            if (sclElementParent != null)
            {
                // Get the generic list of children.
                List<SclElement> lChildElement = sclElementParent.GetList(SclDef.SCL_E_DAI);

                // GetList returns the list registered by DeclareElement under SCL_E_DAI; a parent
                // that never loaded DAI children has no such list.
                if (lChildElement != null)
                {
                    // Duplicate child element of this item
                    XElement ce = new XElement(GetXElement());

                    // The XElement copy constructor is deep, so the copy carries all attributes
                    // and the Text, Private and Val children, which CreateAndAddToList then loads
                    // as typed objects.
                    if (ce != null)
                    {
                        // Create and add child element
                        DAIRef = DAI.CreateAndAddToList(sclElementParent, ce, lChildElement, true, reference, positionReference);
                    }
                }
            }

            // return the element
            return DAIRef;
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="DAI"/> class.
        /// </summary>
        /// <param name="sclMng">SCL Manager instance.</param>
        /// <param name="parent">Parent <see cref="SclElement"/> instance.</param>
        /// <param name="xelement">Related XElement instance.</param>
        /// <param name="sclAttributeDefinition">List of attribute definitions. Used to instantiate the SclAttribute child element.</param>    
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet).</param>
        /// <param name="reference">SclElement reference relative to the position.</param>
        /// <param name="positionReference">Indicates where the element will be created (before, after or first/last depending of the type).</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        public DAI(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, DAI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null ? reference : referenceNoTyped), positionReference)
        {
            // add to parent
            if (parent != null)
            {
                // The constructor registers itself with the parent before CreateAndAddToList
                // places it in the typed list or loads its children, so the parent knows the child
                // even if list insertion is later skipped.
                GetParent().AddChild(this);
            }

            // call child specific code
            OnCreated(sclMng, parent, xelement);
        }
        #endregion

        #region Create

        /// <summary>
        /// Creates a <see cref="DAI"/> instance and its children and adds it to the list.
        /// </summary>
        /// <param name="parent">Parent <see cref="SclElement"/> of on the instance DAI</param>
        /// <param name="node">XML element containing the data of the inserted <see cref="DAI"/></param>
        /// <param name="dAIs">list where the <see cref="DAI"/> shall be added</param>
        /// <param name="createXElement">Indicates if the xelement shall be created in the parent content (used when true to create elements that not exist in the XML yet)</param>
        /// <param name="reference">Reference <see cref="DAI"/> for the insertion position</param>
        /// <param name="positionReference">Insertion position relative to reference (before or after or first)</param>
        /// <param name="elementMng">SCL element manager</param>
        /// <param name="referenceNoTyped">Element that maps with the expected element type. Used when the type definition is missing, e.g. extension.</param>
        /// <returns>the created <see cref="DAI"/> instance</returns>
        public static DAI CreateAndAddToList(SclElement parent, XElement node, List<SclElement> dAIs = null, bool createXElement = false, DAI reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            // The result is null when no manager can be found: parent is null and elementMng was
            // not given.
            DAI dairesult = null;

            // get the SCL manager
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // instantiate the attribute definition of the element SclAttribute of an element DAI: SclAttribute
                SclAttributeDefinition sadSclAttributes = null;
                // These definitions are used to build the SclAttribute objects. The order is desc,
                // ix, name, sAddr, valImport, valKind, and each one is added only if the one
                // before it was created.
                List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();

                if (sclAttributeDefinition != null)
                {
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

                                sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_sAddr, true, null);

                                if (sadSclAttributes != null)
                                {
                                    sclAttributeDefinition.Add(sadSclAttributes);

                                    sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_valImport, true, null);

                                    if (sadSclAttributes != null)
                                    {
                                        sclAttributeDefinition.Add(sadSclAttributes);

                                        sadSclAttributes = SclAttributeDefinition.Create(SclDef.SCL_A_valKind, true, null);

                                        if (sadSclAttributes != null)
                                        {
                                            sclAttributeDefinition.Add(sadSclAttributes);

                                            // instantiate the element DAI: DAI
                                            dairesult = new DAI(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);

                                            // From here on the instance already exists and is
                                            // attached to its parent; the steps below only place
                                            // it in dAIs and load its children.
                                            if (dairesult != null)
                                            {
                                                // add 'DAI' instance to the list
                                                if (dAIs != null)
                                                {
                                                    // With a reference, the insertion index comes from
                                                    // the reference's position. For example, if the
                                                    // reference is at index 2, After inserts at 3 and
                                                    // any other position inserts at 2, which pushes the
                                                    // reference to 3.
                                                    if (reference != null)
                                                    {
                                                        int index = dAIs.IndexOf(reference);
                                                        // When the reference is not in dAIs, the new
                                                        // instance is not added to the list at all, although
                                                        // it is still attached to the parent.
                                                        if (index != -1)
                                                        {
                                                            if (positionReference == SclPosition.After) index++;
                                                            dAIs.Insert(index, dairesult);
                                                        }
                                                    }
                                                    else
                                                    {
                                                        // Without a reference, only After (append) and First
                                                        // (index 0) put the instance in the list; any other
                                                        // position leaves it out of dAIs.
                                                        if (positionReference == SclPosition.After) dAIs.Add(dairesult);
                                                        else if (positionReference == SclPosition.First) dAIs.Insert(0, dairesult);
                                                    }
                                                }

                                                // add the 'Text' child element to the current element
                                                dairesult.Texts = Text.LoadAndCreateList(node, dairesult);
                                                // add the 'Private' child element to the current element
                                                dairesult.Privates = Private.LoadAndCreateList(node, dairesult);
                                                // add the 'Val' child element to the current element
                                                dairesult.Vals = Val.LoadAndCreateList(node, dairesult);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return dairesult;
        }
        #endregion


        #region Load

        /// <summary>
        /// Creates an instance of each node in the <c>DAI</c> of the parentElement
        /// </summary>
        /// <param name="parentElement">Parent XElement</param>
        /// <param name="parentItem">Parent <see cref="SclElement"/></param>
        /// <returns>List of <see cref="SclElement"/> containing the instances created.</returns> 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // A null parentElement gives null rather than an empty list, and no list is declared
            // on parentItem in that case.
            List<SclElement> oItems = null;

            if (parentElement != null)
            {
                // fill list with list of child node
                var nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DAI);

                // When there are no DAI nodes, the result is an empty list that is still declared,
                // so a later GetList or Duplicate finds a list to insert into.
                oItems = new List<SclElement>();

                // declare the list within the parent item
                parentItem.DeclareElement(SclDef.SCL_E_DAI, oItems);

                // iterate to fill list of children
                foreach (XElement xml in nodes)
                {
                    // The list is declared before the loop so that each created DAI is appended to
                    // the same list the parent already knows; reference is null and the position
                    // is After, so the file order is kept.
                    DAI.CreateAndAddToList(parentItem, xml, oItems);
                }
            }

            // Document order of the DAI nodes is the order of the returned list.
            return oItems;
        }
        #endregion

    }
}
