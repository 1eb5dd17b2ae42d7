/*
 * Models an IED element of an SCL document on top of SclElement. The static CreateAndAddToList
 * builds an IED from an XElement with definitions for its ten attributes. It places the IED in the
 * parent's IED list next to an optional reference, then loads its Text, Private, Services,
 * AccessPoint and KDC child lists from the same node; LoadAndCreateList does this for every IED
 * child of a parent node. Instance methods add, remove and list those children, read and write
 * attributes and clone the IED. BuildExtension sorts the IED into an IedRange from its
 * manufacturer and type.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class IED : SclElement
    {
        #region private Attributes
        /// <summary>
        /// Typed child lists. Within this class only CreateAndAddToList assigns them, so an IED
        /// built directly through the constructor has them null and the accessors below would
        /// throw.
        /// </summary>
        List<SclElement> Texts;
        List<SclElement> Privates;
        List<SclElement> Servicess;
        List<SclElement> AccessPoints;
        List<SclElement> KDCs;
        #endregion
        #region public properties
        /// <summary>
        /// Unknown until BuildExtension recognises the manufacturer and type; OnCreated resets it.
        /// </summary>
        private SclDef.SCL_IED_RANGE IedRange_ = SclDef.SCL_IED_RANGE.IED_UNKNOWN;
        public SclDef.SCL_IED_RANGE IedRange { get { return IedRange_; } }
        #endregion
        #region public Constructor
        /// <summary>
        /// A typed reference takes priority over referenceNoTyped when passed to the base. When
        /// there is a parent, AddChild is called on it with index 0 before OnCreated runs.
        /// </summary>
        public IED(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, IED reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion
        #region public methods

        // in SclElement
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            // Only clears the range; the classification is left to BuildExtension.
            IedRange_ = SclDef.SCL_IED_RANGE.IED_UNKNOWN;
            // Extension in BuildExtension
        }

        /// <summary>
        /// Needs both type and manufacturer; if either is null, the range stays as it is. A
        /// manufacturer containing the tested vendor string, ignoring case, with a four-character
        /// type starting with P is classified by the type's third character: 3 gives IED_Px3x, 4
        /// gives IED_Px4x, and anything else leaves it unchanged. A manufacturer equal to the other
        /// tested string, with a type beginning SMTB_, gives IED_SMTB.
        /// </summary>
        public override void BuildExtension()
        {
            if (SclAtype != null && SclAmanufacturer != null)
            {
                if (SclAmanufacturer.ToLower().Contains("zallanex"))
                {
                    if (SclAtype.Length == 4 && SclAtype.Substring(0, 1) == "P")
                    {
                        if (SclAtype.Substring(2, 1) == "3")
                        {
                            IedRange_ = SclDef.SCL_IED_RANGE.IED_Px3x;
                        }
                        else
                          if (SclAtype.Substring(2, 1) == "4")
                        {
                            IedRange_ = SclDef.SCL_IED_RANGE.IED_Px4x;
                        }
                    }
                }
                else if (SclAmanufacturer.ToLower().Equals("se") &&
                    SclAtype.StartsWith("SMTB_"))
                {
                    IedRange_ = SclDef.SCL_IED_RANGE.IED_SMTB;
                }
            }

            // The base extension runs after the range is set.
            base.BuildExtension();
        }
        /// <summary>
        /// Get the access point by name
        /// </summary>
        /// <param name = "apname" > Acess Point name</param>
        /// <returns> Acess Point</returns>
        public AccessPoint GetAccessPoint(string apname)
        {
            // Returns the first access point whose name matches exactly, or null when none does,
            // since List.Find yields the default when nothing matches.
            return AccessPoints.Find(x => ((AccessPoint)x).SclAname == apname) as AccessPoint;
        }

        public AccessPoint AddAccessPoint(string name, string router = null, string clock = null, string desc = null)
        {
            // Builds a minimal AccessPoint node in the SCL namespace that carries the name and
            // those of router, clock and desc that are given.
            var node = new XElement(SclDef.ns_scl + SclDef.SCL_E_AccessPoint,
                new XAttribute(SclDef.SCL_A_name, name),
                (router != null) ? new XAttribute(SclDef.SCL_A_router, router) : null,
                (clock != null) ? new XAttribute(SclDef.SCL_A_clock, clock) : null,
                (desc != null) ? new XAttribute(SclDef.SCL_A_desc, desc) : null);
            // XElement skips null content, so a null router, clock or desc leaves that attribute
            // absent. The node is then added through the XElement overload with no reference and
            // the After default.
            return AddAccessPoint(node);
        }

        public string GetValue()
        {
            // XElement.Value concatenates all descendant text, not just the element's direct text.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Unlike GetValue, the write goes through SclOperation.EChange with this element's
            // change-set value and number instead of setting the XML directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion
        #region SclAttribute properties
        /// <summary>
        /// Each attribute property reads or writes its SCL attribute through the base GetAttribute
        /// and SetAttribute. GooseSubcribing_Px34x checks configVersion by prefix to choose input
        /// counts and DDB ordinals.
        /// </summary>
        public string SclAconfigVersion
        {
            get { return GetAttribute(SclDef.SCL_A_configVersion); }
            set { SetAttribute(SclDef.SCL_A_configVersion, value); }
        }
        public string SclAdesc
        {
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }
        public string SclAengRight
        {
            get { return GetAttribute(SclDef.SCL_A_engRight); }
            set { SetAttribute(SclDef.SCL_A_engRight, value); }
        }
        public string SclAmanufacturer
        {
            get { return GetAttribute(SclDef.SCL_A_manufacturer); }
            set { SetAttribute(SclDef.SCL_A_manufacturer, value); }
        }
        public string SclAname
        {
            get { return GetAttribute(SclDef.SCL_A_name); }
            set { SetAttribute(SclDef.SCL_A_name, value); }
        }
        public string SclAoriginalSclRelease
        {
            get { return GetAttribute(SclDef.SCL_A_originalSclRelease); }
            set { SetAttribute(SclDef.SCL_A_originalSclRelease, value); }
        }
        public string SclAoriginalSclRevision
        {
            get { return GetAttribute(SclDef.SCL_A_originalSclRevision); }
            set { SetAttribute(SclDef.SCL_A_originalSclRevision, value); }
        }
        public string SclAoriginalSclVersion
        {
            get { return GetAttribute(SclDef.SCL_A_originalSclVersion); }
            set { SetAttribute(SclDef.SCL_A_originalSclVersion, value); }
        }
        public string SclAowner
        {
            get { return GetAttribute(SclDef.SCL_A_owner); }
            set { SetAttribute(SclDef.SCL_A_owner, value); }
        }
        /// <summary>
        /// BuildExtension reads type and manufacturer, so setting them here does not change
        /// IedRange until BuildExtension runs again.
        /// </summary>
        public string SclAtype
        {
            get { return GetAttribute(SclDef.SCL_A_type); }
            set { SetAttribute(SclDef.SCL_A_type, value); }
        }
        #endregion
        #region get methodsMethods/Methods

        public SCL GetSCL()
        {
            // Null when the parent is not an SCL element, since the as cast yields null.
            return this.GetParent() as SCL;
        }
        #endregion

        #region specific Methods
        #region SCL Form generated Methods

        /// <summary>
        /// Add a Text element 
        /// </summary>
        /// <param name="node">Text element to add</param>
        /// <param name="reference">References of the element</param>
        /// <param name="positionReference">before or after the reference</param>
        /// <param name="referenceNoTyped">References is an unknown element</param>
        /// <returns>Text</returns>
        public Text AddText(XElement node, Text reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Creates the Text with createXElement true, passing Texts as the list it joins and
            // the reference and position for its placement.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove a Text element 
        /// </summary>
        /// <param name="text">Te element to be removed</param>
        /// <returns>XElement</returns>
        public XElement RemoveText(Text text)
        {
            // Drops the element from the typed list first, then from the model through
            // RemoveChild, whose result is returned; List.Remove does nothing if the element is
            // absent. The other Remove methods follow the same two steps.
            Texts.Remove(text);
            var parent = GetParent();
            return RemoveChild(text);
        }

        /// <summary>
        /// Add a Private element 
        /// </summary>
        /// <param name="node">Private element to add</param>
        /// <param name="reference">References of the element</param>
        /// <param name="positionReference">before or after the reference</param>
        /// <param name="referenceNoTyped">References is an unknown element</param>
        /// <returns>Private</returns>
        public Private AddPrivate(XElement node, Private reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove a Private element 
        /// </summary>
        /// <param name="private">Te element to be removed</param>
        /// <returns>XElement</returns>
        public XElement RemovePrivate(Private @private)
        {
            // Same two steps as RemoveText, applied to Privates.
            Privates.Remove(@private);
            var parent = GetParent();
            return RemoveChild(@private);
        }

        /// <summary>
        /// Add a Services element 
        /// </summary>
        /// <param name="node">Services element to add</param>
        /// <param name="reference">References of the element</param>
        /// <param name="positionReference">before or after the reference</param>
        /// <param name="referenceNoTyped">References is an unknown element</param>
        /// <returns>Services</returns>
        public Services AddServices(XElement node, Services reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            // GetServices returns null once more than one Services element has been added.
            return Services.CreateAndAddToList(this, node, Servicess, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove a Services element 
        /// </summary>
        /// <param name="services">Te element to be removed</param>
        /// <returns>XElement</returns>
        public XElement RemoveServices(Services services)
        {
            Servicess.Remove(services);
            var parent = GetParent();
            return RemoveChild(services);
        }

        /// <summary>
        /// Add a AccessPoint element 
        /// </summary>
        /// <param name="node">AccessPoint element to add</param>
        /// <param name="reference">References of the element</param>
        /// <param name="positionReference">before or after the reference</param>
        /// <param name="referenceNoTyped">References is an unknown element</param>
        /// <returns>AccessPoint</returns>
        public AccessPoint AddAccessPoint(XElement node, AccessPoint reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            // The name-based AddAccessPoint overload calls this after it builds the node.
            return AccessPoint.CreateAndAddToList(this, node, AccessPoints, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove a AccessPoint element 
        /// </summary>
        /// <param name="accessPoint">Te element to be removed</param>
        /// <returns>XElement</returns>
        public XElement RemoveAccessPoint(AccessPoint accessPoint)
        {
            AccessPoints.Remove(accessPoint);
            var parent = GetParent();
            return RemoveChild(accessPoint);
        }

        /// <summary>
        /// Add a KDC element 
        /// </summary>
        /// <param name="node">KDC element to add</param>
        /// <param name="reference">References of the element</param>
        /// <param name="positionReference">before or after the reference</param>
        /// <param name="referenceNoTyped">References is an unknown element</param>
        /// <returns>KDC</returns>
        public KDC AddKDC(XElement node, KDC reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            // KDC children are kept in KDCs, which CreateAndAddToList loads from the node
            // alongside the other lists.
            return KDC.CreateAndAddToList(this, node, KDCs, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Remove a KDC element 
        /// </summary>
        /// <param name="kDC">Te element to be removed</param>
        /// <returns>XElement</returns>
        public XElement RemoveKDC(KDC kDC)
        {
            KDCs.Remove(kDC);
            var parent = GetParent();
            return RemoveChild(kDC);
        }

        /// <summary>
        /// Provides the single Text element 
        /// </summary>
        /// <returns>Text</returns>
        public Text GetText()
        {
            // Returns a Text only when exactly one exists; zero or two Texts both give null.
            Text ret = null;
            if (Texts.Count == 1)
            {
                ret = Texts.First() as Text;
            }
            return ret;
        }

        /// <summary>
        /// Provides the list of Private elements 
        /// </summary>
        /// <returns>List<Private></returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Copies into a new list so callers cannot change Privates; an entry that is not a
            // Private becomes null through the as cast.
            var lst = new List< Private>();
            foreach (var el in Privates)
            {
                lst.Add(el as Private);
            }
            return lst.AsReadOnly();
        }

        /// <summary>
        /// Provides the single Services element 
        /// </summary>
        /// <returns>Services</returns>
        public Services GetServices()
        {
            // Same rule as GetText: exactly one Services element, otherwise null.
            Services ret = null;
            if (Servicess.Count == 1)
            {
                ret = Servicess.First() as Services;
            }
            return ret;
        }

        /// <summary>
        /// Provides the list of AccessPoint elements 
        /// </summary>
        /// <returns>List<AccessPoint></returns>
        public ReadOnlyCollection<AccessPoint> GetAccessPoints()
        {
            // Read-only copy, as in GetPrivates.
            var lst = new List< AccessPoint>();
            foreach (var el in AccessPoints)
            {
                lst.Add(el as AccessPoint);
            }
            return lst.AsReadOnly();
        }

        /// <summary>
        /// Provides the list of KDC elements 
        /// </summary>
        /// <returns>List<KDC></returns>
        public ReadOnlyCollection<KDC> GetKDCs()
        {
            var lst = new List< KDC>();
            foreach (var el in KDCs)
            {
                lst.Add(el as KDC);
            }
            return lst.AsReadOnly();
        }

        #endregion SCL Form generated Methods Region / end

        /// <summary>
        /// Duplicate the IED,  create a clone of the selected IED
        /// </summary>
        /// <param name="sclElement">Parent of the cloned element, by default, the same as the original one</param>
        /// <param name="reference">Reference to the cloned IED to set the location of the new one, 
        /// either directly o insIED a list</param>
        /// <param name="positionReference">Position regarding the refence element, BEFORE or AFTER</param>
        /// <returns>The cloned elemente reference</returns>
        public IED Duplicate(SclElement sclElement = null, IED reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            // Deep-copies this IED's XML and creates a new IED from it in the parent's IED list,
            // placed by reference and position. The copy keeps every attribute, name included,
            // since nothing here changes it. Returns null when there is no parent or the parent
            // has no IED list.
            IED ret = null;
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                var lst = parent.GetList(SclDef.SCL_E_IED);
                if (lst != null)
                {
                    // The XElement copy constructor makes a deep copy with no parent, so later
                    // changes to the clone leave the original untouched.
                    var clone = new XElement(this.GetXElement());
                    if (clone != null)
                    {
                        // No manager is passed, so CreateAndAddToList uses the parent's.
                        ret = CreateAndAddToList(parent, clone, lst, true, reference, positionReference);
                    }
                }
            }
            return ret;
        }

        #endregion  specific Methods
        #region static methods

        /// <summary>
        /// Uses the parent's manager, or elementMng when there is no parent; with neither, it
        /// returns null. It then defines the ten IED attributes, stopping with null if any
        /// definition is not created, constructs the IED and places it in iEDs.
        /// </summary>
        public static IED CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> iEDs = null, bool createXElement = false,
            IED reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            IED ret = null;
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                var sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // Every attribute is defined with the same arguments, true and null.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_configVersion,
                        true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc,
                            true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_engRight,
                                true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_manufacturer,
                                    true, null);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_name,
                                        true, null);
                                    if (sclAttributeDefinition != null)
                                    {
                                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_originalSclRelease,
                                            true, null);
                                        if (sclAttributeDefinition != null)
                                        {
                                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_originalSclRevision,
                                                true, null);
                                            if (sclAttributeDefinition != null)
                                            {
                                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_originalSclVersion,
                                                    true, null);
                                                if (sclAttributeDefinition != null)
                                                {
                                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_owner, true, null);
                                                    if (sclAttributeDefinition != null)
                                                    {
                                                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_type,
                                                            true, null);
                                                        if (sclAttributeDefinition != null)
                                                        {
                                                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                                                            ret = new IED(mng, parent, node, sclAttributeDefinitions,
                                                                createXElement, reference,
                                                                positionReference, referenceNoTyped);
                                                            if (ret != null)
                                                            {
                                                                if (iEDs != null)
                                                                {
                                                                    // With a reference found at index i, the IED goes to
                                                                    // i+1 for After or to i for Before. In [A, B, C]
                                                                    // with reference B and After, it lands between B and
                                                                    // C. A reference that is not in the list leaves the
                                                                    // IED out of iEDs.
                                                                    if (reference != null)
                                                                    {
                                                                        var indexref = iEDs.IndexOf(reference);
                                                                        if (indexref != -1)
                                                                        {
                                                                            if (positionReference == SclElement.SclPosition.After)
                                                                            {
                                                                                indexref++;
                                                                            }
                                                                            iEDs.Insert(indexref, ret);
                                                                        }
                                                                    }
                                                                    else
                                                                    {
                                                                        // Without a reference, After appends the IED and
                                                                        // Before puts it first.
                                                                        if (positionReference == SclElement.SclPosition.After)
                                                                        {
                                                                            iEDs.Add(ret);
                                                                        }
                                                                        else
                                                                        if (positionReference == SclElement.SclPosition.Before)
                                                                        {
                                                                            iEDs.Insert(0, ret);
                                                                        }
                                                                    }

                                                                }
                                                                // Child lists are filled here, after construction
                                                                // and placement, each loaded from the same node with
                                                                // the new IED as parent. This is the only place in
                                                                // the class that sets them.
                                                                ret.Texts = Text.LoadAndCreateList(node, ret);
                                                                ret.Privates = Private.LoadAndCreateList(node, ret);
                                                                ret.Servicess = Services.LoadAndCreateList(node, ret);
                                                                ret.AccessPoints = AccessPoint.LoadAndCreateList(node, ret);
                                                                ret.KDCs = KDC.LoadAndCreateList(node, ret);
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
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Create a IED  list of SclElement
        /// </summary>
        /// <param name="parentElement">The xml node which must include the node corresponding to  IED elements </param>
        /// <param name="parentItem">The  parent element model item which should include the list to be created</param>
        /// <returns>The list of  SclElements</returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // Returns null for a null parentElement. Otherwise it declares the new list on
            // parentItem before loading, then adds each IED child in document order, since no
            // reference is given. A node with no IED children still gets an empty declared list.
            List<SclElement> ret = null;
            if (parentElement != null)
            {
                // Elements returns only direct children in the SCL namespace, so IEDs deeper in
                // the tree are not picked up.
                var list = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_IED);
                ret = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_IED, ret, false, false);
                foreach (var el in list)
                {
                    CreateAndAddToList(parentItem, el, ret);
                }
            }
            return ret;
        }
        #endregion
    }
}
