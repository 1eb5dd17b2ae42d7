/*
 * Wraps the root SCL element, holding typed lists of its Text, Private, Header, Communication, IED
 * and DataTypeTemplates children together with the schema version read from the XML at creation.
 * CreateAndAddToList builds the object, places it in an optional owning list and then loads every
 * child list from the same XElement. LoadAndCreateList applies this to each SCL child of a parent
 * and registers the list so that Duplicate can find it. Lookup helpers resolve an IED or a
 * SubNetwork by name, and the single-child getters return null unless exactly one child of that
 * kind exists. Root is separate state that only SetRoot fills.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class SCL : SclElement
    {
        /// <summary>
        /// These lists stay null until CreateAndAddToList assigns them after construction, so the
        /// Add, Remove and Get methods need an SCL built that way.
        /// </summary>
        List<SclElement> Texts;
        List<SclElement> Privates;
        List<SclElement> Headers;
        List<SclElement> Communications;
        List<SclElement> IEDs;
        List<SclElement> DataTypeTemplatess;

        /// <summary>
        /// Filled once in OnCreated from the XElement given to the constructor, with no setter
        /// afterwards.
        /// </summary>
        private SclSchemaVersion sclSchemaVersion_;

        /// <summary>
        /// Set only through SetRoot and null until a caller does so.
        /// </summary>
        public SclRoot Root { get; private set; }

        public void SetRoot(SclRoot root)
        {
            this.Root = root;
        }

        public SclSchemaVersion SclSchemaVersion
        {
            get { return sclSchemaVersion_; }
        }

        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            // Runs from the constructor and reads the version from the xelement passed there,
            // before any child lists have been loaded.
            sclSchemaVersion_ = SclSchemaVersion.Build(xelement);
        }

        public override void BuildExtension()
        {
            base.BuildExtension();
        }


        public IED GetIED()
        {
            IED Obj = null;
            // Returns an IED only when the document holds exactly one; with none or several the
            // result is null, though GetIED(iedname) and GetIEDs still reach them.
            if (IEDs.Count() == 1)
            {
                Obj = IEDs.First() as IED;
            }
            return Obj;
        }

        public IED GetIED(String iedname)
        {
            // List.Find returns the first IED whose name attribute equals iedname, so with
            // duplicate names the earlier one wins; null is returned when none matches.
            return IEDs.Find(x => (x as IED).SclAname == iedname) as IED;
        }

        public SubNetwork GetSubNetwork(String apname)
        {
            SubNetwork subNetworkServer = null;

            bool bFound = false;
            // Relies on GetCommunication, which returns a value only when there is exactly one
            // Communication child.
            foreach (var subNetwork in GetCommunication().GetSubNetworks())
            {
                // Compares apname with each SubNetwork's name attribute; the flag ends the loop at
                // the first match, so the earliest SubNetwork with that name is returned, or null
                // when none matches.
                if (subNetwork.SclAname == apname)
                {
                    subNetworkServer = subNetwork;
                    bFound = true;
                }
                if (bFound) break;
            }
            return subNetworkServer;
        }

        public string SclArelease
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_release);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_release, value);
            }
        }
        public string SclArevision
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_revision);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_revision, value);
            }
        }
        public string SclAversion
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_version);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_version, value);
            }
        }
        #region Managment of Text
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Each Add method builds the child through its type's CreateAndAddToList with
            // createXElement true and inserts it into the matching typed list relative to
            // reference.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // Each Remove method drops the child from its typed list before RemoveChild detaches
            // it and returns its XElement.
            Texts.Remove(text);
            _ = GetParent();
            return RemoveChild(text);
        }
        #endregion
        #region Managment of Private
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            _ = GetParent();
            return RemoveChild(@private);
        }
        #endregion
        #region Managment of Header
        public Header AddHeader(XElement node, Header reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Header.CreateAndAddToList(this, node, Headers, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveHeader(Header header)
        {
            Headers.Remove(header);
            _ = GetParent();
            return RemoveChild(header);
        }
        #endregion
        #region Managment of Communication
        public Communication AddCommunication(XElement node, Communication reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Communication.CreateAndAddToList(this, node, Communications, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveCommunication(Communication communication)
        {
            Communications.Remove(communication);
            _ = GetParent();
            return RemoveChild(communication);
        }
        #endregion
        #region Managment of IED
        public IED AddIED(XElement node, IED reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return IED.CreateAndAddToList(this, node, IEDs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveIED(IED iED)
        {
            IEDs.Remove(iED);
            _ = GetParent();
            return RemoveChild(iED);
        }
        #endregion
        #region Managment of DataTypeTemplates
        public DataTypeTemplates AddDataTypeTemplates(XElement node, DataTypeTemplates reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DataTypeTemplates.CreateAndAddToList(this, node, DataTypeTemplatess, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDataTypeTemplates(DataTypeTemplates dataTypeTemplates)
        {
            DataTypeTemplatess.Remove(dataTypeTemplates);
            _ = GetParent();
            return RemoveChild(dataTypeTemplates);
        }
        #endregion

        #region Get of Text
        public Text GetText()
        {
            Text text = null;
            // Zero or several Text children both give null.
            if (Texts.Count == 1)
            {
                text = Texts.First() as Text;
            }
            return text;
        }
        #endregion
        #region Get of Private
        public System.Collections.ObjectModel.ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a new list on each call, so the read-only result is a snapshot that later
            // changes to Privates do not reach; a non-Private entry would appear as null.
            List<Private> privates = new List<Private>();

            foreach (var element in Privates)
            {
                privates.Add(element as Private);
            }

            return privates.AsReadOnly();
        }
        #endregion
        #region Get of Header
        public Header GetHeader()
        {
            Header header = null;
            // A Header is returned only when exactly one exists.
            if (Headers.Count == 1)
            {
                header = Headers.First() as Header;
            }
            return header;
        }
        #endregion
        #region Get of Communication
        public Communication GetCommunication()
        {
            Communication communication = null;
            // Exactly one Communication is required; GetSubNetwork depends on this.
            if (Communications.Count == 1)
            {
                communication = Communications.First() as Communication;
            }
            return communication;
        }
        #endregion
        #region Get of IED
        public System.Collections.ObjectModel.ReadOnlyCollection<IED> GetIEDs()
        {
            List<IED> iEDs = new List<IED>();

            foreach (var element in IEDs)
            {
                iEDs.Add(element as IED);
            }

            return iEDs.AsReadOnly();
        }
        #endregion
        #region Get of DataTypeTemplates
        public DataTypeTemplates GetDataTypeTemplates()
        {
            DataTypeTemplates dataTypeTemplates = null;
            // Exactly one DataTypeTemplates is required, and LN.BuildExtension depends on this to
            // find its LNodeType.
            if (DataTypeTemplatess.Count == 1)
            {
                dataTypeTemplates = DataTypeTemplatess.First() as DataTypeTemplates;
            }
            return dataTypeTemplates;
        }
        #endregion

        #region Duplicate
        public SCL Duplicate(SclElement sclElement = null, SCL reference = null, SclPosition positionReference = SclPosition.After)
        {
            SCL element = null;
            // Without an explicit target the copy is placed under this element's own parent.
            SclElement parentElement = sclElement == null ? GetParent() : sclElement;
            if (parentElement != null)
            {
                // Uses the list that LoadAndCreateList registered under the SCL element name; if
                // none was declared, null is returned.
                List<SclElement> sclElements = parentElement.GetList(SclDef.SCL_E_SCL);
                if (sclElements != null)
                {
                    // The XElement copy constructor makes a deep copy, so the duplicate owns its
                    // own XML tree.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        element = CreateAndAddToList(parentElement, xElement, sclElements, true, reference, positionReference);
                    }
                }
            }
            return element;
        }
        #endregion
        #region Build an item
        public SCL(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, SCL reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
              base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base constructor receives reference or, failing that, referenceNoTyped; parent
            // registration happens before OnCreated reads the schema version.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion
        #region Create a new list of XML element
        public static SCL CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sCLs = null, bool createXElement = false, SCL reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SCL element = null;
            // When parent is null the manager must come from elementMng; with neither available,
            // nothing is created and null is returned.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // Definitions for release, revision and version are built in this order, each
                    // with the flag true, and passed to the constructor.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_release, true);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_revision, true);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_version, true);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                element = new SCL(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                if (element != null)
                                {
                                    if (sCLs != null)
                                    {
                                        if (reference != null)
                                        {
                                            // For [a, b, c] with reference b, After inserts at
                                            // index 2 and Before at index 1; a reference missing
                                            // from the list leaves the new element out of it.
                                            int index = sCLs.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclPosition.After)
                                                {
                                                    index++;
                                                }
                                                sCLs.Insert(index, element);
                                            }
                                        }
                                        else if (positionReference == SclPosition.After)
                                        {
                                            // Without a reference, After appends and Before
                                            // inserts at the front.
                                            sCLs.Add(element);
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            sCLs.Insert(0, element);
                                        }
                                    }
                                    // Child lists are loaded from the same node only after the
                                    // element is built and placed, and they stay null until these
                                    // lines run.
                                    element.Texts = Text.LoadAndCreateList(node, element);
                                    element.Privates = Private.LoadAndCreateList(node, element);
                                    element.Headers = Header.LoadAndCreateList(node, element);
                                    element.Communications = Communication.LoadAndCreateList(node, element);
                                    element.IEDs = IED.LoadAndCreateList(node, element);
                                    element.DataTypeTemplatess = DataTypeTemplates.LoadAndCreateList(node, element);
                                }
                            }
                        }
                    }
                }
            }
            return element;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sclElements = null;
            if (parentElement != null)
            {
                // Only direct SCL children in the SCL namespace are selected.
                IEnumerable<XElement> subElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SCL);
                sclElements = new List<SclElement>();
                // The list is declared with the parent before filling, so Duplicate can later find
                // it through GetList.
                parentItem.DeclareElement(SclDef.SCL_E_SCL, sclElements);
                foreach (XElement subElement in subElements)
                {
                    // Each element is appended with the default position After, keeping document
                    // order.
                    _ = CreateAndAddToList(parentItem, subElement, sclElements);
                }
            }

            return sclElements;
        }
        #endregion
    }
}
