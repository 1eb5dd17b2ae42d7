/*
 * Represents one LN element of an SCL document, keeping typed lists of its Text, Private, DataSet,
 * ReportControl, LogControl, DOI, Inputs and Log children. Instances are built by the static
 * CreateAndAddToList, which constructs the node, places it in an owning list relative to an
 * optional reference, and then loads each child list from the same XElement. LoadAndCreateList
 * does this for every LN child of a parent XElement and registers the resulting list with the
 * parent, which is how Duplicate later finds it through GetList. The constructor attaches the node
 * to its parent and derives Name from prefix, lnClass and inst. BuildExtension links the node to
 * the LNodeType whose id equals lnType, while the Add, Remove and Get methods keep each typed list
 * and the parent's children in step.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// The instantiated type of the referenced LNodeType. The value must be
    /// consistent w.r.t. LNClass.
    /// </summary>

    public class LN : LNBase
    {
        /// <summary>
        /// Each child list stays null until CreateAndAddToList assigns it after construction, so
        /// the Add, Remove and Get methods below need an LN that was built through that path.
        /// </summary>
        List<SclElement> Texts;
        List<SclElement> Privates;
        List<SclElement> DataSets;
        List<SclElement> ReportControls;
        List<SclElement> LogControls;
        List<SclElement> DOIs;
        List<SclElement> Inputss;
        List<SclElement> Logs;

        /// <summary>
        /// Set only in OnCreated, so it reflects prefix, lnClass and inst as they were when the
        /// constructor ran; later changes through the attribute setters do not alter it.
        /// </summary>
        private string Name_;

        public string Name { get => Name_;}

        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            // The parts are concatenated with no separators: prefix "A", lnClass "BCDE" and inst
            // "1" give "ABCDE1".
            if (SclAprefix != null)
            {
                Name_ = SclAprefix + SclAlnClass + SclAinst;
            }
            else
            {
                // With no prefix the name is lnClass followed by inst; a null part adds nothing
                // because C# string concatenation treats null as empty, so lnClass "BCDE" with no
                // inst gives "BCDE".
                Name_ = SclAlnClass + SclAinst;
            }
        }

        public override void BuildExtension()
        {
            // Find returns the first LNodeType whose id equals lnType, or null when none matches;
            // this relies on GetDataTypeTemplates returning a value, which it does only when the
            // SCL holds exactly one DataTypeTemplates.
            LNodeType LNTypeObj = SCL.GetDataTypeTemplates().GetLNodeTypes().ToList().Find(id => id.SclAid == SclAlnType);

            if (LNTypeObj != null)
            {
                // The link is made only on a match, so an lnType with no matching LNodeType leaves
                // the node unlinked while the base extension still runs.
                AddOrUpdateLinkAndReverse(LNTypeObj);
            }

            base.BuildExtension();
        }

        public override DOI AddDOI(String name, DOI reference = null, SclPosition positionReference = SclPosition.After)
        {
            XElement xElement;

            // Builds a new DOI XElement from the name alone, then lets DOI.CreateAndAddToList wrap
            // it with createXElement true and place it in DOIs relative to reference.
            xElement = DOI.Create(name);

            return DOI.CreateAndAddToList(this, xElement, DOIs, true, reference, positionReference);
        }


        public string GetValue()
        {
            // XElement.Value concatenates the text of all descendant text nodes, so text held
            // inside child elements is included in the result.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Writes through SclOperation.EChange with the current change-set values instead of
            // editing the XElement directly, passing Element and the new string.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }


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
        public string SclAinst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_inst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_inst, value);
            }
        }
        public string SclAlnClass
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnClass);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnClass, value);
            }
        }
        public string SclAlnType
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnType);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnType, value);
            }
        }
        /// <summary>
        /// Prefix is the only part of Name that OnCreated leaves out entirely when this returns
        /// null.
        /// </summary>
        public string SclAprefix
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_prefix);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_prefix, value);
            }
        }

        public LDevice GetLDevice()
        {
            // Returns null when there is no parent or the parent is not an LDevice, because of the
            // as cast.
            return GetParent() as LDevice;
        }


        #region Managment of Text
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Every Add method follows this pattern: the child type's CreateAndAddToList builds
            // the wrapper with createXElement true and inserts it into the matching typed list,
            // with reference, position and referenceNoTyped passed on unchanged.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // Every Remove method first drops the child from its typed list and then detaches it
            // through RemoveChild, handing the returned XElement back to the caller.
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
        #region Managment of DataSet
        public DataSet AddDataSet(XElement node, DataSet reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DataSet.CreateAndAddToList(this, node, DataSets, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDataSet(DataSet dataSet)
        {
            DataSets.Remove(dataSet);
            _ = GetParent();
            return RemoveChild(dataSet);
        }
        #endregion
        #region Managment of ReportControl
        public ReportControl AddReportControl(XElement node, ReportControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return ReportControl.CreateAndAddToList(this, node, ReportControls, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveReportControl(ReportControl reportControl)
        {
            ReportControls.Remove(reportControl);
            _ = GetParent();
            return RemoveChild(reportControl);
        }
        #endregion
        #region Managment of LogControl
        public LogControl AddLogControl(XElement node, LogControl reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return LogControl.CreateAndAddToList(this, node, LogControls, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveLogControl(LogControl logControl)
        {
            LogControls.Remove(logControl);
            _ = GetParent();
            return RemoveChild(logControl);
        }
        #endregion
        #region Managment of DOI
        public DOI AddDOI(XElement node, DOI reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return DOI.CreateAndAddToList(this, node, DOIs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDOI(DOI dOI)
        {
            DOIs.Remove(dOI);
            _ = GetParent();
            return RemoveChild(dOI);
        }
        #endregion
        #region Managment of Inputs
        public Inputs AddInputs(XElement node, Inputs reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Inputs.CreateAndAddToList(this, node, Inputss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveInputs(Inputs inputs)
        {
            Inputss.Remove(inputs);
            _ = GetParent();
            return RemoveChild(inputs);
        }
        #endregion
        #region Managment of Log
        public Log AddLog(XElement node, Log reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Log.CreateAndAddToList(this, node, Logs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveLog(Log log)
        {
            Logs.Remove(log);
            _ = GetParent();
            return RemoveChild(log);
        }
        #endregion

        #region Get of Text
        public Text GetText()
        {
            Text text = null;
            // Returns null both when there is no Text and when there are several, so a caller
            // cannot tell those two cases apart.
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
            // Copies into a fresh list on every call, so the read-only result is a snapshot that
            // later Add or Remove calls do not change; an entry that is not a Private becomes null
            // through the as cast.
            List<Private> privates = new List<Private>();

            foreach (var element in Privates)
            {
                privates.Add(element as Private);
            }

            return privates.AsReadOnly();
        }
        #endregion
        #region Get of DataSet
        public System.Collections.ObjectModel.ReadOnlyCollection<DataSet> GetDataSets()
        {
            List<DataSet> dataSets = new List<DataSet>();

            foreach (var element in DataSets)
            {
                dataSets.Add(element as DataSet);
            }

            return dataSets.AsReadOnly();
        }
        #endregion
        #region Get of ReportControl
        public System.Collections.ObjectModel.ReadOnlyCollection<ReportControl> GetReportControls()
        {
            List<ReportControl> reportControls = new List<ReportControl>();

            foreach (var element in ReportControls)
            {
                reportControls.Add(element as ReportControl);
            }

            return reportControls.AsReadOnly();
        }
        #endregion
        #region Get of LogControl
        public System.Collections.ObjectModel.ReadOnlyCollection<LogControl> GetLogControls()
        {
            List<LogControl> logControls = new List<LogControl>();

            foreach (var element in LogControls)
            {
                logControls.Add(element as LogControl);
            }

            return logControls.AsReadOnly();
        }
        #endregion
        #region Get of DOI
        /// <summary>
        /// Overrides the LNBase version and exposes the same DOIs list that both AddDOI overloads
        /// fill.
        /// </summary>
        public override System.Collections.ObjectModel.ReadOnlyCollection<DOI> GetDOIs()
        {
            List<DOI> dOIs = new List<DOI>();

            foreach (var element in DOIs)
            {
                dOIs.Add(element as DOI);
            }

            return dOIs.AsReadOnly();
        }
        #endregion
        #region Get of Inputs
        public Inputs GetInputs()
        {
            Inputs inputs = null;
            // As with GetText, a single Inputs child is required; zero or several give null.
            if (Inputss.Count == 1)
            {
                inputs = Inputss.First() as Inputs;
            }
            return inputs;
        }
        #endregion
        #region Get of Log
        public System.Collections.ObjectModel.ReadOnlyCollection<Log> GetLogs()
        {
            List<Log> logs = new List<Log>();

            foreach (var element in Logs)
            {
                logs.Add(element as Log);
            }

            return logs.AsReadOnly();
        }
        #endregion

        #region Duplicate
        public LN Duplicate(SclElement sclElement = null, LN reference = null, SclPosition positionReference = SclPosition.After)
        {
            LN element = null;
            // Without an explicit target the copy is placed under this node's own parent.
            SclElement parentElement = sclElement == null ? GetParent() : sclElement;
            if (parentElement != null)
            {
                // GetList returns the list that LoadAndCreateList registered through
                // DeclareElement; if the target never declared an LN list, nothing is created and
                // null is returned.
                List<SclElement> sclElements = parentElement.GetList(SclDef.SCL_E_LN);
                if (sclElements != null)
                {
                    // The XElement copy constructor deep-copies the element with its attributes
                    // and descendants, so the duplicate shares no XML nodes with this one.
                    XElement xElement = new XElement(GetXElement());
                    if (xElement != null)
                    {
                        // The new LN is created under the owner of the list it is inserted into.
                        element = CreateAndAddToList(parentElement, xElement, sclElements, true, reference, positionReference);
                    }
                }
            }
            return element;
        }
        #endregion
        #region Build an item
        /// <summary>
        /// Create an instance of LogicalNode class from an XElement object
        /// </summary>
        public LN(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, LN reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) :
              base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base constructor receives reference when it is given and referenceNoTyped
            // otherwise; the node is registered with its parent before OnCreated reads the
            // attributes to build Name.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }
        #endregion
        #region Create a new list of XML element
        public static LN CreateAndAddToList(SclElement parent, XElement node, List<SclElement> lNs = null, bool createXElement = false, LN reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LN element = null;
            // A parent supplies its own manager, and elementMng is used only when parent is null;
            // with neither available, nothing is created and null is returned.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // The five attribute definitions, desc, inst, lnClass, lnType and prefix, are
                    // built in this order, each with the flag true, and handed to the constructor.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_inst, true);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnType, true);
                                if (sclAttributeDefinition != null)
                                {
                                    sclAttributeDefinitions.Add(sclAttributeDefinition);
                                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true);
                                    if (sclAttributeDefinition != null)
                                    {
                                        sclAttributeDefinitions.Add(sclAttributeDefinition);
                                        element = new LN(mng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                        if (element != null)
                                        {
                                            if (lNs != null)
                                            {
                                                if (reference != null)
                                                {
                                                    // For a list [a, b, c] with reference b, IndexOf
                                                    // gives 1; After raises it to 2, giving [a, b, new,
                                                    // c], while Before keeps 1, giving [a, new, b, c].
                                                    // If reference is not in the list, the element is
                                                    // still created but not inserted.
                                                    int index = lNs.IndexOf(reference);
                                                    if (index != -1)
                                                    {
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            index++;
                                                        }
                                                        lNs.Insert(index, element);
                                                    }
                                                }
                                                else if (positionReference == SclPosition.After)
                                                {
                                                    // Without a reference, After appends to the end and
                                                    // Before inserts at the front; any other position
                                                    // leaves the list unchanged.
                                                    lNs.Add(element);
                                                }
                                                else if (positionReference == SclPosition.Before)
                                                {
                                                    lNs.Insert(0, element);
                                                }
                                            }
                                            // Children are loaded from the same node passed in,
                                            // building wrappers for every Text, Private, DataSet,
                                            // ReportControl, LogControl, DOI, Inputs and Log child
                                            // element; the fields stay null until these lines run.
                                            element.Texts = Text.LoadAndCreateList(node, element);
                                            element.Privates = Private.LoadAndCreateList(node, element);
                                            element.DataSets = DataSet.LoadAndCreateList(node, element);
                                            element.ReportControls = ReportControl.LoadAndCreateList(node, element);
                                            element.LogControls = LogControl.LoadAndCreateList(node, element);
                                            element.DOIs = DOI.LoadAndCreateList(node, element);
                                            element.Inputss = Inputs.LoadAndCreateList(node, element);
                                            element.Logs = Log.LoadAndCreateList(node, element);
                                        }
                                    }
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
            // A null parentElement gives null, while a parent with no LN children gives an empty
            // list that is still declared.
            if (parentElement != null)
            {
                // Only direct children named LN in the SCL namespace are picked up; LN elements
                // nested deeper belong to other parents.
                IEnumerable<XElement> subElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LN);
                sclElements = new List<SclElement>();
                // The list is declared with the parent before it is filled, and this is the same
                // list that Duplicate later retrieves through GetList.
                parentItem.DeclareElement(SclDef.SCL_E_LN, sclElements);
                foreach (XElement subElement in subElements)
                {
                    // Each call passes the list with no reference and the default position After,
                    // so elements are appended in document order.
                    _ = CreateAndAddToList(parentItem, subElement, sclElements);
                }
            }

            return sclElements;
        }
        #endregion
    }
}
