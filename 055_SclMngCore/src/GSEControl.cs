/*
 * Represents a control block held by an LN0 and links it to the rest of the SCL model.
 * BuildExtension looks up the GSE entry in the Communication section whose ConnectedAP iedName,
 * cbName and ldInst match this block's IED, name and LDevice, and the DataSet in the same LDevice
 * named by datSet. IsConfigured reads both the block's attributes and that linked GSE, so it
 * depends on BuildExtension having run. GetGoCBRef and GetGoCBMMSRef compose reference strings
 * from the IED, LDevice, LN0 and block names. Construction creates the block, places it in the
 * parent's list, then loads Text, Private, IEDName and Protocol children.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class GSEControl : SclElement
    {
        /// <summary>
        /// Links set by BuildExtension; OnCreated clears them and the setters never do, so a link
        /// found in an earlier call stays when a later call finds no match.
        /// </summary>
        private GSE GSE;
        private DataSet DataSet;

        #region Standalone elements

        /// <summary>
        /// Null until CreateAndAddToList loads them after construction.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> IEDNames;
        private List<SclElement> Protocols;

        #endregion

        #region Getters

        public GSE GetGSE()
        {
            return GSE;
        }

        public DataSet GetDataSet()
        {
            return DataSet;
        }

        /// <summary>
        /// Called from the constructor before the child lists exist; it only resets the two links.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            GSE = null;
            DataSet = null;
        }

        #endregion

        /// <summary>
        /// GSE is resolved before DataSet; neither lookup uses the other's result.
        /// </summary>
        public override void BuildExtension()
        {
            SetGSE();
            SetDataSet();
            base.BuildExtension();
        }

        /// <summary>
        /// Searches all DataSet descendants of the owning LDevice for a name equal to datSet.
        /// Exactly one match is needed; zero or several leave DataSet unchanged, and an empty or
        /// missing datSet skips the search. Unlike SetGSE, exceptions here are not caught, so a
        /// block whose parent is not an LN0 throws.
        /// </summary>
        void SetDataSet()
        {
            string value = SclAdatSet;

            if (!string.IsNullOrEmpty(value))
            {
                IEnumerable<SclElement> datasets = GetLN0().GetLDevice().GetSclElemDescendants(SclDef.SCL_E_DataSet).Where(n => ((DataSet)n).SclAname == value);

                if (datasets.Count() == 1)
                {
                    this.DataSet = datasets.Single() as DataSet;
                }
            }
        }

        /// <summary>
        /// Walks every ConnectedAP in the Communication section and stops at the first GSE whose
        /// cbName equals this block's name and whose ldInst equals the LDevice inst, inside a
        /// ConnectedAP whose iedName equals the owning IED name. Any exception along the chain is
        /// swallowed and leaves GSE as it was.
        /// </summary>
        void SetGSE()
        {
            try
            {
                foreach (ConnectedAP connectedAP in GetRoot().GetSCL().GetCommunication().GetSclElemDescendants(SclDef.SCL_E_ConnectedAP))
                {
                    if (connectedAP.SclAiedName == (GetParent() as LN0).GetLDevice().GetServer().GetAccessPoint().GetIED().SclAname)
                    {
                        // break leaves only this inner loop; the check after it ends the outer
                        // loop once a link exists.
                        foreach (GSE gse in connectedAP.GetSclElemDescendants(SclDef.SCL_E_GSE))
                        {
                            if (gse.SclAcbName == SclAname && gse.SclAldInst == (GetParent() as LN0).GetLDevice().SclAinst)
                            {
                                GSE = gse;
                                break;
                            }
                        }
                        if (GSE != null) break;
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// True only when a GSE is linked, the datSet attribute exists and is not empty, confRev is
        /// above zero, and the linked GSE's APPID read as hexadecimal is above zero: confRev "1"
        /// with APPID "0001" gives true, APPID "0000" gives false. The conditions short-circuit, so
        /// the parses run only after the earlier checks pass. A linked GSE without exactly one
        /// Address makes GetAddress return null, and the call throws.
        /// </summary>
        public bool IsConfigured()
        {
            bool configured = false;
            P p = null;

            GSE gse = GetGSE();

            // int.Parse throws on a missing or non-decimal confRev, or a missing or non-hexadecimal
            // APPID. Those cases reach the caller as an exception, not as false.
            if (gse != null && GetXElement().Attribute(SclDef.SCL_A_datSet) != null && SclAdatSet != "" &&
                int.Parse(SclAconfRev) > 0 && int.Parse(gse.GetAddress().GetP(SclDef.SCL_V_ConnectedAP_GSE_AddressP_type_APPID, out p), NumberStyles.HexNumber) > 0)
                configured = true;

            return configured;
        }

        /// <summary>
        /// Built by prepending to the block name, so the result reads IED name, LDevice inst,
        /// IECRefLDLNSep, lnClass, IECRefSep, block name. There is no separator between IED name
        /// and inst: IED "X", inst "Y", lnClass "LLN0", name "gcb1" give "XY", then the separator,
        /// "LLN0", the separator and "gcb1". Throws if the parent is not an LN0.
        /// </summary>
        public string GetGoCBRef()
        {
            StringBuilder goCBRef = new StringBuilder(SclAname);

            goCBRef.Insert(0, SclDef.IECRefSep);

            LN0 lN0 = GetLN0();

            goCBRef.Insert(0, lN0.SclAlnClass);
            goCBRef.Insert(0, SclDef.IECRefLDLNSep);

            LDevice lDevice = lN0.GetLDevice();
            goCBRef.Insert(0, lDevice.SclAinst);

            IED iED = lDevice.GetServer().GetAccessPoint().GetIED();
            goCBRef.Insert(0, iED.SclAname);

            return goCBRef.ToString();
        }

        /// <summary>
        /// Same prepending as GetGoCBRef but with IECMMSRefSep and the GO functional constraint
        /// between lnClass and name: IED name, inst, IECRefLDLNSep, lnClass, IECMMSRefSep, "GO",
        /// IECMMSRefSep, name. The enum member's ToString supplies the text "GO".
        /// </summary>
        public string GetGoCBMMSRef()
        {
            StringBuilder goCB = new StringBuilder(SclAname);

            goCB.Insert(0, SclDef.IECMMSRefSep);
            goCB.Insert(0, SclEnum.FunctionalConstraint.GO.ToString());
            goCB.Insert(0, SclDef.IECMMSRefSep);

            LN0 lN0 = GetLN0();

            goCB.Insert(0, lN0.SclAlnClass);
            goCB.Insert(0, SclDef.IECRefLDLNSep);

            LDevice lDevice = lN0.GetLDevice();
            goCB.Insert(0, lDevice.SclAinst);

            IED iED = lDevice.GetServer().GetAccessPoint().GetIED();
            goCB.Insert(0, iED.SclAname);

            return goCB.ToString();
        }

        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Goes through SclOperation.EChange with the change-set value and number rather than
            // editing the XElement directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        #region Semantic Traversal Methods

        public string SclAappID
        {
            get => GetAttribute(SclDef.SCL_A_appID);
            set => SetAttribute(SclDef.SCL_A_appID, value);
        }

        public string SclAconfRev
        {
            get => GetAttribute(SclDef.SCL_A_confRev);
            set => SetAttribute(SclDef.SCL_A_confRev, value);
        }

        /// <summary>
        /// datSet names the DataSet that SetDataSet looks up; IsConfigured also checks the raw XML
        /// attribute, so one that is present but empty still counts as not configured.
        /// </summary>
        public string SclAdatSet
        {
            get => GetAttribute(SclDef.SCL_A_datSet);
            set => SetAttribute(SclDef.SCL_A_datSet, value);
        }

        public string SclAdesc
        {
            get => GetAttribute(SclDef.SCL_A_desc);
            set => SetAttribute(SclDef.SCL_A_desc, value);
        }

        public string SclAfixedOffs
        {
            get => GetAttribute(SclDef.SCL_A_fixedOffs);
            set => SetAttribute(SclDef.SCL_A_fixedOffs, value);
        }

        /// <summary>
        /// name is the key SetGSE matches against a GSE's cbName, and both reference strings end
        /// with it.
        /// </summary>
        public string SclAname
        {
            get => GetAttribute(SclDef.SCL_A_name);
            set => SetAttribute(SclDef.SCL_A_name, value);
        }

        public string SclAsecurityEnable
        {
            get => GetAttribute(SclDef.SCL_A_securityEnable);
            set => SetAttribute(SclDef.SCL_A_securityEnable, value);
        }

        public string SclAtype
        {
            get => GetAttribute(SclDef.SCL_A_type);
            set => SetAttribute(SclDef.SCL_A_type, value);
        }

        /// <summary>
        /// Null when the parent is not an LN0; GetGoCBRef, GetGoCBMMSRef and SetDataSet then throw.
        /// </summary>
        public LN0 GetLN0() { return GetParent() as LN0; }

        /// <summary>
        /// Adds a new XML child (createXElement is true) into Texts placed relative to reference;
        /// the other Add methods work the same way on their lists.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Removes from the typed list first, then from the element tree; the other Remove methods
        /// keep this order.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            SclElement parent = GetParent();
            return (RemoveChild(text));
        }

        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private private_)
        {
            Privates.Remove(private_);
            SclElement parent = GetParent();
            return (RemoveChild(private_));
        }

        public IEDName AddIEDName(XElement node, IEDName reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return IEDName.CreateAndAddToList(this, node, IEDNames, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveIEDName(IEDName iEDName)
        {
            IEDNames.Remove(iEDName);
            SclElement parent = GetParent();
            return (RemoveChild(iEDName));
        }

        public Protocol AddProtocol(XElement node, Protocol reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Protocol.CreateAndAddToList(this, node, Protocols, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveProtocol(Protocol protocol)
        {
            Protocols.Remove(protocol);
            SclElement parent = GetParent();
            return (RemoveChild(protocol));
        }
        /// <summary>
        /// Null both with no Text child and with several.
        /// </summary>
        public Text GetText()
        {
            Text text = null;

            if (Texts.Count == 1)
                text = Texts.First() as Text;

            return text;
        }

        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> privates = new List<Private>();

            foreach (SclElement sclElem in Privates)
            {
                privates.Add(sclElem as Private);
            }

            return privates.AsReadOnly();
        }

        /// <summary>
        /// Returns every IEDName child in a new read-only list, so later Add or Remove calls do not
        /// change a list already returned.
        /// </summary>
        public ReadOnlyCollection<IEDName> GetIEDNames()
        {
            List<IEDName> iEDNames = new List<IEDName>();

            foreach (SclElement sclElem in IEDNames)
            {
                iEDNames.Add(sclElem as IEDName);
            }

            return iEDNames.AsReadOnly();
        }

        /// <summary>
        /// Only a single Protocol child is returned; zero or several give null.
        /// </summary>
        public Protocol GetProtocol()
        {
            Protocol protocol = null;

            if (Protocols.Count == 1)
                protocol = Protocols.First() as Protocol;

            return protocol;
        }



        #endregion

        #region Duplicate methods

        /// <summary>
        /// Deep-copies this block's XML and adds the copy to the GSEControl list of sclElement, or
        /// of this block's parent when sclElement is null. The new element is created under the
        /// list's owner.
        /// </summary>
        public GSEControl Duplicate(SclElement sclElement = null, GSEControl reference = null, SclPosition positionReference = SclPosition.After)
        {
            GSEControl item = null;

            SclElement item2 = sclElement == null ? GetParent() : sclElement;

            if (item2 != null)
            {
                List<SclElement> list = item2.GetList(SclDef.SCL_E_GSEControl);

                if (list != null)
                {
                    // The XElement copy constructor copies the whole subtree, so
                    // CreateAndAddToList loads the duplicate's children from the copy.
                    XElement xelement = new XElement(GetXElement());

                    if (xelement != null)
                        item = CreateAndAddToList(item2, xelement, list, true, reference, positionReference);
                }
            }

            return item;
        }

        #endregion

        #region Create methods

        /// <summary>
        /// reference, when given, takes precedence over referenceNoTyped as the anchor passed to
        /// the base. The block registers with its parent through AddChild before OnCreated clears
        /// its links.
        /// </summary>
        public GSEControl(SclElementMng sclMng,
            SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            GSEControl reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement,
                 reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
                GetParent().AddChild(this, 0);

            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when neither parent nor elementMng gives a manager. With a reference found
        /// in gSEControls, After inserts just behind it and Before just ahead: [A, B] with
        /// reference B and Before becomes [A, new, B]. A reference missing from the list leaves the
        /// list untouched, though the block still exists as the parent's child. With no reference,
        /// After appends and Before inserts at the front.
        /// </summary>
        public static GSEControl CreateAndAddToList(
            SclElement parent, XElement node,
            List<SclElement> gSEControls = null,
            bool createXElement = false,
            GSEControl reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null,
            SclElement referenceNoTyped = null)
        {
            GSEControl gSEControl = null;

            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributesDefinitionList = new List<SclAttributeDefinition>();

                if (sclAttributesDefinitionList != null)
                {
                    // Declares the eight attributes this block carries, from appID through type.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_appID, true);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributesDefinitionList.Add(sclAttributeDefinition);

                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_confRev, true);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributesDefinitionList.Add(sclAttributeDefinition);

                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_fixedOffs, true);
                                    if (sclAttributeDefinition != null)
                                    {
                                        sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
                                        if (sclAttributeDefinition != null)
                                        {
                                            sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_securityEnable, true);
                                            if (sclAttributeDefinition != null)
                                            {
                                                sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                                                if (sclAttributeDefinition != null)
                                                {
                                                    sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                                    gSEControl = new GSEControl(sclMng,
                                                        parent, node, sclAttributesDefinitionList,
                                                        createXElement,
                                                        reference, positionReference, referenceNoTyped);

                                                    if (gSEControl != null)
                                                    {
                                                        if (gSEControls != null)
                                                        {
                                                            if (reference != null)
                                                            {
                                                                int index = gSEControls.IndexOf(reference);
                                                                if (index != -1)
                                                                {
                                                                    if (positionReference == SclPosition.After)
                                                                        index++;

                                                                    gSEControls.Insert(index, gSEControl);
                                                                }
                                                            }
                                                            else if (positionReference == SclPosition.After)
                                                            {
                                                                gSEControls.Add(gSEControl);
                                                            }
                                                            else if (positionReference == SclPosition.Before)
                                                            {
                                                                gSEControls.Insert(0, gSEControl);
                                                            }
                                                        }

                                                        // Child lists are loaded only after the block
                                                        // exists, because each loader takes it as the
                                                        // parent; until then GetText and the other child
                                                        // getters would fail on null lists.
                                                        gSEControl.Texts = Text.LoadAndCreateList(node, gSEControl);
                                                        gSEControl.Privates = Private.LoadAndCreateList(node, gSEControl);
                                                        gSEControl.IEDNames = IEDName.LoadAndCreateList(node, gSEControl);
                                                        gSEControl.Protocols = Protocol.LoadAndCreateList(node, gSEControl);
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

            return gSEControl;
        }

        /// <summary>
        /// Returns null for a null parentElement; otherwise declares the list on parentItem under
        /// the GSEControl name, which lets Duplicate find it through GetList, then fills it from
        /// the direct GSEControl children in the SCL namespace.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> gSEControls = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> gSEControlElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GSEControl);

                gSEControls = new List<SclElement>();

                parentItem.DeclareElement(SclDef.SCL_E_GSEControl, gSEControls);

                foreach (XElement gSEControlElement in gSEControlElements)
                {
                    CreateAndAddToList(parentItem, gSEControlElement, gSEControls);
                }
            }

            return gSEControls;
        }

        #endregion
    }
}
