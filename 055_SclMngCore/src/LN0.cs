using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// Models an `LN0` element: it keeps one list of wrapped children per child kind and links
    /// itself to the `LNodeType` whose `id` equals its `lnType` attribute.
    /// </summary>
    public class LN0 : LNBase
    {
        private string Name_;
        /// <summary>
        /// Every child list is filled at the end of CreateAndAddToList; an instance built directly
        /// through the constructor keeps these lists null, so the Add, Remove and Get members would
        /// fail on it.
        /// </summary>
        private List<SclElement> Texts = null;
        private List<SclElement> Privates;
        private List<SclElement> DataSets = null;
        private List<SclElement> ReportControls = null;
        private List<SclElement> LogControls = null;
        private List<SclElement> DOIs = null;
        private List<SclElement> Inputss = null;
        private List<SclElement> Logs = null;
        private List<SclElement> GSEControls = null;
        private List<SclElement> SampledValueControls = null;
        private List<SclElement> SettingControls = null;

        /// <summary>
        /// Composed once in OnCreated from `lnClass` and `inst`; later changes to either attribute
        /// are not reflected here.
        /// </summary>
        public string Name { get => Name_; }

        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            // Plain concatenation with no separator, so `lnClass` "LLN0" and an empty `inst` give
            // "LLN0".
            Name_ = SclAlnClass + SclAinst;
        }

        public override void BuildExtension()
        {
            // Only the first `LNodeType` whose `id` matches `lnType` is linked; with no match the
            // node stays unlinked and the base extension still runs.
            LNodeType lnt = SCL.GetDataTypeTemplates().GetLNodeTypes().ToList().Find(id => id.SclAid == SclAlnType);
            if (lnt != null)
            {
                AddOrUpdateLinkAndReverse(lnt);
            }
            // Runs after the link is made, so base-level extension work can already reach the
            // linked node type.
            base.BuildExtension();
        }

        public GSEControl GetGSEControl(string name)
        {
            // Returns the first match by `name`, or null when none matches; duplicates after the
            // first are never reached.
            return GetGSEControls().ToList().Find(e => e.SclAname == name);
        }

        public override DOI AddDOI(string name, DOI reference = null, SclPosition positionReference= SclPosition.After)
        {
            XElement xnode = DOI.Create(name);
            // No referenceNoTyped is passed here, so without a typed reference the new `DOI` is
            // placed only by positionReference.
            return DOI.CreateAndAddToList(this, xnode, DOIs, true, reference, positionReference, null, null);
        }

        public Inputs AddInputs(XElement node)
        {
            // Passes the element that precedes `Inputs` in the schema order as the untyped
            // reference, so the new node is inserted at its schema position rather than simply
            // appended.
            return Inputs.CreateAndAddToList(this, node, Inputss, true, null, SclPosition.After, null, GetPreviousSclElement(SclDef.SCL_E_Inputs));
        }

        #region ***** LNBase-Values *****

        /// <summary>
        /// Returns the value of the element from the Element of the SclElement.
        /// </summary>
        /// <returns></returns>
        public string GetValue()
        {
            // XElement.Value concatenates the text of all descendants, not only the direct text of
            // this element.
            return GetXElement().Value;
        }

        /// <summary>
        /// Set the value of the element in the Element of the SclElement.
        /// </summary>
        /// <param name="s">Value to be set.</param>
        public void SetValue(string s)
        {
            // Goes through SclOperation with the current change-set value and number, so the edit
            // is recorded in the change set instead of writing Element directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        #endregion

        /// <summary>
        /// Gets and sets the `desc` attribute.
        /// </summary>
        public string SclAdesc { get => GetAttribute(SclDef.SCL_A_desc); set => SetAttribute(SclDef.SCL_A_desc, value); }

        /// <summary>
        /// Gets and sets the `inst` attribute.
        /// </summary>
        public string SclAinst { get => GetAttribute(SclDef.SCL_A_inst); set => SetAttribute(SclDef.SCL_A_inst, value); }

        /// <summary>
        /// Gets and sets the `lnClass` attribute.
        /// </summary>
        public string SclAlnClass { get => GetAttribute(SclDef.SCL_A_lnClass); set => SetAttribute(SclDef.SCL_A_lnClass, value); }

        /// <summary>
        /// Gets and sets the `lnType` attribute.
        /// </summary>
        public string SclAlnType { get => GetAttribute(SclDef.SCL_A_lnType); set => SetAttribute(SclDef.SCL_A_lnType, value); }

        #region **** GetSclParent ****   
        /// <summary>
        /// Gets the parent `LDevice`.
        /// </summary>
        public LDevice GetLDevice()
        {
            return GetParent() as LDevice;
        }
        #endregion

        #region **** AddSclElem ****
        /// <summary>
        /// Add a new `Text`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `Text`.
        /// </summary>
        /// <param name="text">The `Text` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveText(Text text)
        {
            // The wrapper leaves the cached list before its XML child is detached; a text not in
            // the list is skipped silently by List.Remove.
            Texts.Remove(text);
            // The returned parent is discarded; only the list removal and RemoveChild change
            // state.
            GetParent();
            return RemoveChild(text);
        }

        /// <summary>
        /// Add a new `Private`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `Private`.
        /// </summary>
        /// <param name="private">The `Private` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            GetParent();
            return RemoveChild(@private);
        }

        /// <summary>
        /// Add a new `DataSet`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public DataSet AddDataSet(XElement node, DataSet reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DataSet.CreateAndAddToList(this, node, DataSets, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `DataSet`.
        /// </summary>
        /// <param name="dataSet">The `DataSet` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveDataSet(DataSet dataSet)
        {
            DataSets.Remove(dataSet);
            GetParent();
            return RemoveChild(dataSet);
        }

        /// <summary>
        /// Add a new `ReportControl`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public ReportControl AddReportControl(XElement node, ReportControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return ReportControl.CreateAndAddToList(this, node, ReportControls, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `ReportControl`.
        /// </summary>
        /// <param name="reportControl">The `ReportControl` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveReportControl(ReportControl reportControl)
        {
            ReportControls.Remove(reportControl);
            GetParent();
            return RemoveChild(reportControl);
        }

        /// <summary>
        /// Add a new `LogControl`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public LogControl AddLogControl(XElement node, LogControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return LogControl.CreateAndAddToList(this, node, LogControls, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `LogControl`.
        /// </summary>
        /// <param name="logControl">The `LogControl` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveLogControl(LogControl logControl)
        {
            LogControls.Remove(logControl);
            GetParent();
            return RemoveChild(logControl);
        }

        /// <summary>
        /// Add a new `DOI`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public DOI AddDOI(XElement node, DOI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DOI.CreateAndAddToList(this, node, DOIs, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `DOI`.
        /// </summary>
        /// <param name="dOI">The `DOI` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveDOI(DOI dOI)
        {
            DOIs.Remove(dOI);
            GetParent();
            return RemoveChild(dOI);
        }

        /// <summary>
        /// Add a new `Inputs`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public Inputs AddInputs(XElement node, Inputs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Inputs.CreateAndAddToList(this, node, Inputss, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `Inputs`.
        /// </summary>
        /// <param name="inputs">The `Inputs` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveInputs(Inputs inputs)
        {
            Inputss.Remove(inputs);
            GetParent();
            return RemoveChild(inputs);
        }

        /// <summary>
        /// Add a new `Log`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public Log AddLog(XElement node, Log reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Log.CreateAndAddToList(this, node, Logs, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `Log`.
        /// </summary>
        /// <param name="log">The `Log` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveLog(Log log)
        {
            Logs.Remove(log);
            GetParent();
            return RemoveChild(log);
        }

        /// <summary>
        /// Add a new `GSEControl`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public GSEControl AddGSEControl(XElement node, GSEControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return GSEControl.CreateAndAddToList(this, node, GSEControls, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `GSEControl`.
        /// </summary>
        /// <param name="gSEControl">The `GSEControl` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveGSEControl(GSEControl gSEControl)
        {
            GSEControls.Remove(gSEControl);
            GetParent();
            return RemoveChild(gSEControl);
        }

        /// <summary>
        /// Add a new `SampledValueControl`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public SampledValueControl AddSampledValueControl(XElement node, SampledValueControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return SampledValueControl.CreateAndAddToList(this, node, SampledValueControls, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `SampledValueControl`.
        /// </summary>
        /// <param name="sampledValueControl">The `SampledValueControl` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveSampledValueControl(SampledValueControl sampledValueControl)
        {
            SampledValueControls.Remove(sampledValueControl);
            GetParent();
            return RemoveChild(sampledValueControl);
        }

        /// <summary>
        /// Add a new `SettingControl`.
        /// </summary>
        /// <param name="node">The element to add.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        /// <returns>The added element.</returns>
        public SettingControl AddSettingControl(XElement node, SettingControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return SettingControl.CreateAndAddToList(this, node, SettingControls, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove a `SettingControl`.
        /// </summary>
        /// <param name="settingControl">The `SettingControl` to be removed.</param>
        /// <returns>The removed element.</returns>
        public XElement RemoveSettingControl(SettingControl settingControl)
        {
            SettingControls.Remove(settingControl);
            GetParent();
            return RemoveChild(settingControl);
        }
        #endregion

        #region **** GetSclElem ****
        /// <summary>
        /// Gets the `Text`.
        /// </summary>
        public Text GetText()
        {
            Text text = null;
            // Returns a `Text` only when exactly one is loaded; with zero or several the result is
            // null.
            if (Texts.Count == 1)
            {
                text = Texts.First() as Text;
            }
            return text;
        }

        /// <summary>
        /// Gets the list of `Private`.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a fresh typed copy on each call, so callers cannot change the internal list
            // through the returned collection.
            List<Private> Privates = new List<Private>();
            // An entry that is not a `Private` becomes a null entry rather than throwing.
            foreach (SclElement sclElem in this.Privates)
                Privates.Add(sclElem as Private);
            return Privates.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `DataSet`.
        /// </summary>
        public ReadOnlyCollection<DataSet> GetDataSets()
        {
            List<DataSet> DataSets = new List<DataSet>();
            foreach (SclElement sclElem in this.DataSets)
                DataSets.Add(sclElem as DataSet);
            return DataSets.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `ReportControl`.
        /// </summary>
        public ReadOnlyCollection<ReportControl> GetReportControls()
        {
            List<ReportControl> ReportControls = new List<ReportControl>();
            foreach (SclElement sclElem in this.ReportControls)
                ReportControls.Add(sclElem as ReportControl);
            return ReportControls.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `LogControl`.
        /// </summary>
        public ReadOnlyCollection<LogControl> GetLogControls()
        {
            List<LogControl> LogControls = new List<LogControl>();
            foreach (SclElement sclElem in this.LogControls)
                LogControls.Add(sclElem as LogControl);
            return LogControls.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `DOI`.
        /// </summary>
        public override ReadOnlyCollection<DOI> GetDOIs()
        {
            List<DOI> DOIs = new List<DOI>();
            foreach (SclElement sclElem in this.DOIs)
                DOIs.Add(sclElem as DOI);
            return DOIs.AsReadOnly();
        }

        /// <summary>
        /// Gets the `Inputs`.
        /// </summary>
        public Inputs GetInputs()
        {
            Inputs inputs = null;
            // Like GetText: null unless exactly one `Inputs` is present.
            if (Inputss.Count == 1)
            {
                inputs = Inputss.First() as Inputs;
            }
            return inputs;
        }

        /// <summary>
        /// Gets the list of `Log`.
        /// </summary>
        public ReadOnlyCollection<Log> GetLogs()
        {
            List<Log> Logs = new List<Log>();
            foreach (SclElement sclElem in this.Logs)
                Logs.Add(sclElem as Log);
            return Logs.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `GSEControl`.
        /// </summary>
        public ReadOnlyCollection<GSEControl> GetGSEControls()
        {
            List<GSEControl> GSEControls = new List<GSEControl>();
            foreach (SclElement sclElem in this.GSEControls)
                GSEControls.Add(sclElem as GSEControl);
            return GSEControls.AsReadOnly();
        }

        /// <summary>
        /// Gets the list of `SampledValueControl`.
        /// </summary>
        public ReadOnlyCollection<SampledValueControl> GetSampledValueControls()
        {
            List<SampledValueControl> SampledValueControls = new List<SampledValueControl>();
            foreach (SclElement sclElem in this.SampledValueControls)
                SampledValueControls.Add(sclElem as SampledValueControl);
            return SampledValueControls.AsReadOnly();
        }

        /// <summary>
        /// Gets the `SettingControl`.
        /// </summary>
        public SettingControl GetSettingControl()
        {
            SettingControl settingControl = null;
            // Null unless exactly one `SettingControl` is present.
            if (SettingControls.Count == 1)
            {
                settingControl = SettingControls.First() as SettingControl;
            }
            return settingControl;
        }


        #endregion

        #region ***** Duplicate *****
        /// <summary>
        /// Duplicate the `LN0`.
        /// </summary>
        /// <param name="sclElement">The parent element in which the new element is to be duplicated.</param>
        /// <param name="reference">The reference element.</param>
        /// <param name="positionReference">The position of the new element regarding the reference element.</param>
        public LN0 Duplicate(SclElement sclElement = null, LN0 reference = null, SclPosition positionReference = SclPosition.After)
        {
            LN0 lN0 = null;
            // With no target given, the copy goes into this node's own parent.
            SclElement iedElement = (sclElement == null) ? GetParent() : sclElement;
            if (iedElement == null)
                return null;
            // The target must already have declared an `LN0` list; otherwise nothing is duplicated
            // and null is returned.
            List<SclElement> LN0s = iedElement.GetList(SclDef.SCL_E_LN0);
            if (LN0s == null)
                return null;
            // Deep-copies the XML, including all children and attributes, so the copy shares no
            // nodes with this element.
            XElement xElement = new XElement(GetXElement());
            // The XElement copy constructor never returns null, so this branch is never taken.
            if (xElement == null)
                return null;
            // The copy is parented under the element the list comes from.
            lN0 = CreateAndAddToList(iedElement, xElement, LN0s, createXElement: true, reference: reference, positionReference: positionReference);

            return lN0;
        }
        #endregion

        #region **** Constructors ****
        /// <summary>
        /// Initialize a new instance of the `LN0` class.
        /// </summary>
        /// <param name="sclMng">The manager.</param>
        /// <param name="parent">The parent element.</param>
        /// <param name="xelement">The element.</param>
        /// <param name="sclAttributeDefinition">The list of class members bound to SCL attributes (used to load or create attributes as needed).</param>
        /// <param name="createXElement">If `true`, the element is to be created.</param>
        /// <param name="reference">The element to use to position the new element.</param>
        /// <param name="positionReference">The position of the new element relative to the reference element.</param>
        public LN0(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, LN0 reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            // Registers itself as the parent's first child only when a parent exists; detached
            // instances are not registered.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            // Runs after the base constructor has loaded or created the attributes, so `lnClass`
            // and `inst` can be read for Name.
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Create and add an instance of the `LN0` class to the list passed by parameter.
        /// </summary>
        /// <param name="parent">The parent element.</param>
        /// <param name="node">The element to associate with the object.</param>
        /// <param name="lN0s">The list in which to add the new instance.</param>
        /// <param name="createXElement">If `true`, the element is to be created.</param>
        /// <param name="reference">The element to use to position the new element.</param>
        /// <param name="positionReference">The position of the new element relative to the reference element.</param>
        /// <param name="elementMng">The manager to be used for the creation of the new element if the parent is not specified.</param>
        /// <param name="referenceNoTyped">The no typed element to use to position the new element.</param>
        /// <returns>The `LN0` instance.</returns>
        public static LN0 CreateAndAddToList(SclElement parent, XElement node, List<SclElement> lN0s = null, bool createXElement = false, LN0 reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LN0 item = null;
            // An explicit manager is used only when there is no parent; with neither, null is
            // returned and nothing is created.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return item;
            SclAttributeDefinition sclAttributeDefinition = null;
            List<SclAttributeDefinition> lSclAttributeDefinition = new List<SclAttributeDefinition>();
            if (lSclAttributeDefinition == null)
                return item;
            // Declares the four attributes this class binds (`desc`, `inst`, `lnClass`, `lnType`)
            // so the base constructor loads or creates them.
            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
            if (sclAttributeDefinition == null)
                return item;
            lSclAttributeDefinition.Add(sclAttributeDefinition);
            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_inst, true, null);
            if (sclAttributeDefinition == null)
                return item;
            lSclAttributeDefinition.Add(sclAttributeDefinition);
            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true, null);
            if (sclAttributeDefinition == null)
                return item;
            lSclAttributeDefinition.Add(sclAttributeDefinition);
            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnType, true, null);
            if (sclAttributeDefinition == null)
                return item;
            lSclAttributeDefinition.Add(sclAttributeDefinition);
            item = new LN0(sclMng, parent, node, lSclAttributeDefinition, createXElement, reference: reference, positionReference: positionReference, referenceNoTyped: referenceNoTyped);
            if (item == null)
                return item;
            if (lN0s != null)
            {
                // With a reference that is not in the list, the item is built but not added to the
                // list.
                if (reference != null)
                {
                    int index = lN0s.IndexOf(reference);
                    if (index != -1)
                    {
                        // After turns the found index into the slot just past the reference;
                        // Before inserts at the reference's own index and pushes it one place
                        // down.
                        if (positionReference == SclPosition.After)
                            index++;
                        lN0s.Insert(index, item);
                    }
                }
                else if (positionReference == SclPosition.After)
                    lN0s.Add(item);
                else if (positionReference == SclPosition.Before)
                    lN0s.Insert(0, item);
            }
            // Child lists are loaded after the item is inserted into its parent list and after its
            // constructor has run; each loader reads the given node, so a created node with no
            // children yields empty lists.
            item.Texts = Text.LoadAndCreateList(node, item);
            item.Privates = Private.LoadAndCreateList(node, item);
            item.DataSets = DataSet.LoadAndCreateList(node, item);
            item.ReportControls = ReportControl.LoadAndCreateList(node, item);
            item.LogControls = LogControl.LoadAndCreateList(node, item);
            item.DOIs = DOI.LoadAndCreateList(node, item);
            item.Inputss = Inputs.LoadAndCreateList(node, item);
            item.Logs = Log.LoadAndCreateList(node, item);
            item.GSEControls = GSEControl.LoadAndCreateList(node, item);
            item.SampledValueControls = SampledValueControl.LoadAndCreateList(node, item);
            item.SettingControls = SettingControl.LoadAndCreateList(node, item);

            return item;
        }

        /// <summary>
        /// Load the instances of an element of the SCL file.
        /// </summary>
        /// <param name="parentElement">The element of the SCL file.</param>
        /// <param name="parentItem">The parent item.</param>
        /// <returns>The list of the instances loaded.</returns>
        public new static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // A null parent element yields null, not an empty list.
            List<SclElement> LN0s = null;
            if (parentElement == null)
                return LN0s;
            IEnumerable<XElement> l = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LN0);
            LN0s = new List<SclElement>();
            // The list is declared on the parent before it is filled, so the parent can reach it
            // by name through GetList while entries are still being added.
            parentItem.DeclareElement(SclDef.SCL_E_LN0, LN0s, false, true);
            foreach (XElement x in l)
            {
                // Elements are appended in document order, because no reference is passed and the
                // default position is After.
                CreateAndAddToList(parentItem, x, LN0s);
            }
            return LN0s;
        }
        #endregion
    }
}
