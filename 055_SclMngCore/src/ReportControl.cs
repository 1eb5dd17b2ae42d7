/*
 * Wraps ReportControl elements of the SCL XML tree: nine string attributes plus five child
 * collections for Text, Private, TrgOps, OptFields and RptEnabled elements. CreateAndAddToList
 * builds the control, places it in its owner's list and then loads each child collection from the
 * same XElement, so every child wrapper is parented to the new control. The Add and Remove methods
 * change those collections after loading, and the single-item getters read them. Duplicate copies
 * the whole XML subtree, so the child wrappers of the copy are rebuilt from the copied elements.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Collections.ObjectModel;

namespace SclMng.Core
{
    public class ReportControl : SclElement
    {
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Sends the new text to SclOperation.EChange with the change-set values; nothing here
        /// edits the XElement directly.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(this.Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Each SclA property maps to one attribute name in SclDef and stays a raw string; no
        /// parsing or validation happens at this level.
        /// </summary>
        public String SclAbuffered
        {
            get { return GetAttribute(SclDef.SCL_A_buffered); }
            set { SetAttribute(SclDef.SCL_A_buffered, value); }
        }
        public String SclAbufTime
        {
            get { return GetAttribute(SclDef.SCL_A_bufTime); }
            set { SetAttribute(SclDef.SCL_A_bufTime, value); }
        }
        public String SclAconfRev
        {
            get { return GetAttribute(SclDef.SCL_A_confRev); }
            set { SetAttribute(SclDef.SCL_A_confRev, value); }
        }
        public String SclAdatSet
        {
            get { return GetAttribute(SclDef.SCL_A_datSet); }
            set { SetAttribute(SclDef.SCL_A_datSet, value); }
        }
        public String SclAdesc
        {
            get { return GetAttribute(SclDef.SCL_A_desc); }
            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }
        public String SclAindexed
        {
            get { return GetAttribute(SclDef.SCL_A_indexed); }
            set { SetAttribute(SclDef.SCL_A_indexed, value); }
        }
        public String SclAintgPd
        {
            get { return GetAttribute(SclDef.SCL_A_intgPd); }
            set { SetAttribute(SclDef.SCL_A_intgPd, value); }
        }
        public String SclAname
        {
            get { return GetAttribute(SclDef.SCL_A_name); }
            set { SetAttribute(SclDef.SCL_A_name, value); }
        }
        public String SclArptID
        {
            get { return GetAttribute(SclDef.SCL_A_rptID); }
            set { SetAttribute(SclDef.SCL_A_rptID, value); }
        }

        /// <summary>
        /// Child lists stay null until CreateAndAddToList loads them from a non-null XElement. The
        /// getters and Remove methods read them without a null check.
        /// </summary>
        private List<SclElement> Texts = null;
        /// <summary>
        /// Passes this control as the parent and Texts as the list, with createXElement true. The
        /// new Text goes into this control's own collection, placed by reference and
        /// positionReference.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Takes the Text out of Texts first; List.Remove does nothing if it is absent. The method
        /// then returns the XElement that RemoveChild gives back.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            var parent = this.GetParent();
            return RemoveChild(text);
        }

        private List<SclElement> Privates = null;
        /// <summary>
        /// Same pattern as AddText, but for Private children kept in Privates.
        /// </summary>
        public Private AddPrivate(XElement node, Private reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Takes the item out of Privates and returns the result of RemoveChild for it.
        /// </summary>
        public XElement RemovePrivate(Private private0)
        {
            Privates.Remove(private0);
            var parent = this.GetParent();
            return RemoveChild(private0);
        }

        private List<SclElement> TrgOpss = null;
        /// <summary>
        /// Adds a TrgOps child to TrgOpss, positioned by reference or positionReference.
        /// </summary>
        public TrgOps AddTrgOps(XElement node, TrgOps reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return TrgOps.CreateAndAddToList(this, node, TrgOpss, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Takes the item out of TrgOpss and returns the result of RemoveChild for it.
        /// </summary>
        public XElement RemoveTrgOps(TrgOps trgOps)
        {
            TrgOpss.Remove(trgOps);
            var parent = this.GetParent();
            return RemoveChild(trgOps);
        }

        private List<SclElement> OptFieldss = null;
        /// <summary>
        /// Adds an OptFields child to OptFieldss with createXElement true.
        /// </summary>
        public OptFields AddOptFields(XElement node, OptFields reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return OptFields.CreateAndAddToList(this, node, OptFieldss, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Takes the item out of OptFieldss and returns the result of RemoveChild for it.
        /// </summary>
        public XElement RemoveOptFields(OptFields optFields)
        {
            OptFieldss.Remove(optFields);
            var parent = this.GetParent();
            return RemoveChild(optFields);
        }

        private List<SclElement> RptEnableds = null;
        /// <summary>
        /// Adds an RptEnabled child to RptEnableds with createXElement true.
        /// </summary>
        public RptEnabled AddRptEnabled(XElement node, RptEnabled reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return RptEnabled.CreateAndAddToList(this, node, RptEnableds, true, reference, positionReference, referenceNoTyped: referenceNoTyped);
        }
        /// <summary>
        /// Takes the item out of RptEnableds and returns the result of RemoveChild for it.
        /// </summary>
        public XElement RemoveRptEnabled(RptEnabled rptEnabled)
        {
            RptEnableds.Remove(rptEnabled);
            var parent = this.GetParent();
            return RemoveChild(rptEnabled);
        }

        /// <summary>
        /// Returns the Text only when exactly one is loaded; with zero or with two or more it
        /// returns null.
        /// </summary>
        public Text GetText()
        {
            Text result = null;
            if (Texts.Count == 1)
            {
                result = Texts.First() as Text;
            }
            return result;
        }

        /// <summary>
        /// Returns a read-only snapshot, so later changes to Privates are not reflected. An item
        /// that is not a Private becomes null through the as cast.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> privates = new List<Private>();
            foreach (var item in Privates)
            {
                privates.Add(item as Private);
            }
            return privates.AsReadOnly();
        }
        /// <summary>
        /// Returns null unless exactly one TrgOps is present, for example when two were loaded.
        /// </summary>
        public TrgOps GetTrgOps()
        {
            TrgOps result = null;
            if (TrgOpss.Count == 1)
            {
                result = TrgOpss.First() as TrgOps;
            }
            return result;
        }

        /// <summary>
        /// Returns null unless OptFieldss holds exactly one item.
        /// </summary>
        public OptFields GetOptFields()
        {
            OptFields result = null;
            if (OptFieldss.Count == 1)
            {
                result = OptFieldss.First() as OptFields;
            }
            return result;
        }
        /// <summary>
        /// Returns null unless RptEnableds holds exactly one item.
        /// </summary>
        public RptEnabled GetRptEnabled()
        {
            RptEnabled result = null;
            if (RptEnableds.Count == 1)
            {
                result = RptEnableds.First() as RptEnabled;
            }
            return result;
        }

        /// <summary>
        /// Returns null when there is no target parent or no list under the ReportControl element
        /// name. Because CreateAndAddToList loads children from the copied node, the duplicate gets
        /// its own Text, Private, TrgOps, OptFields and RptEnabled wrappers.
        /// </summary>
        public ReportControl Duplicate(SclElement sclElement = null, ReportControl reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            ReportControl result = null;
            SclElement parent = (sclElement == null) ? (GetParent()) : (sclElement);
            if (parent != null)
            {
                List<SclElement> list = parent.GetList(SclDef.SCL_E_ReportControl);
                if (list != null)
                {
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        result = CreateAndAddToList(parent, element, list, true, reference, positionReference);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Uses reference when it is set, otherwise referenceNoTyped. It attaches to the parent
        /// only if one was given, then calls OnCreated. The child lists are not loaded here but by
        /// CreateAndAddToList afterward.
        /// </summary>
        public ReportControl(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ReportControl reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? (reference) : (referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }


        /// <summary>
        /// Registers nine attribute definitions, each created with true and null, in the same order
        /// as the properties above. It returns null when no manager can be found from parent or
        /// elementMng.
        /// </summary>
        public static ReportControl CreateAndAddToList(SclElement parent, XElement node, List<SclElement> reportControls = null, bool createXElement = false, ReportControl reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ReportControl result = null;
            SclElementMng mng = (parent != null) ? (parent.GetMng()) : (elementMng);
            if (mng != null)
            {
                SclAttributeDefinition sAD0 = null;
                List<SclAttributeDefinition> attrs = new List<SclAttributeDefinition>();
                if (attrs != null)
                {
                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_buffered, true, null);
                    if (sAD0 != null)
                    {
                        attrs.Add(sAD0);
                        sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_bufTime, true, null);
                        if (sAD0 != null)
                        {
                            attrs.Add(sAD0);
                            sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_confRev, true, null);
                            if (sAD0 != null)
                            {
                                attrs.Add(sAD0);
                                sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true, null);
                                if (sAD0 != null)
                                {
                                    attrs.Add(sAD0);
                                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                                    if (sAD0 != null)
                                    {
                                        attrs.Add(sAD0);
                                        sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_indexed, true, null);
                                        if (sAD0 != null)
                                        {
                                            attrs.Add(sAD0);
                                            sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_intgPd, true, null);
                                            if (sAD0 != null)
                                            {
                                                attrs.Add(sAD0);
                                                sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_name, true, null);
                                                if (sAD0 != null)
                                                {
                                                    attrs.Add(sAD0);
                                                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_rptID, true, null);
                                                    if (sAD0 != null)
                                                    {
                                                        attrs.Add(sAD0);
                                                        result = new ReportControl(mng, parent, node, attrs, createXElement, reference, positionReference, referenceNoTyped);
                                                        if (result != null)
                                                        {
                                                            if (reportControls != null)
                                                            {
                                                                // With reference B in [A, B] and After, the new
                                                                // control goes to index 2; with any other position
                                                                // it goes to index 1. A reference that is not found
                                                                // leaves the list unchanged.
                                                                if (reference != null)
                                                                {
                                                                    int index = reportControls.IndexOf(reference);
                                                                    {
                                                                        if (index != -1)
                                                                        {
                                                                            if (positionReference == SclPosition.After)
                                                                            {
                                                                                index += 1;
                                                                            }
                                                                            reportControls.Insert(index, result);
                                                                        }
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    if (positionReference == SclPosition.After)
                                                                    {
                                                                        reportControls.Add(result);
                                                                    }
                                                                    else if (positionReference == SclPosition.Begin)
                                                                    {
                                                                        reportControls.Insert(0, result);
                                                                    }
                                                                }
                                                            }
                                                            // Runs even when reportControls is null or no list
                                                            // slot was found. The children are loaded after the
                                                            // control is constructed, because each child wrapper
                                                            // needs result as its parent. A null node leaves all
                                                            // five lists null.
                                                            result.Texts = Text.LoadAndCreateList(node, result);
                                                            result.Privates = Private.LoadAndCreateList(node, result);
                                                            result.TrgOpss = TrgOps.LoadAndCreateList(node, result);
                                                            result.OptFieldss = OptFields.LoadAndCreateList(node, result);
                                                            result.RptEnableds = RptEnabled.LoadAndCreateList(node, result);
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
            return result;
        }


        /// <summary>
        /// Returns null only for a null parentElement, and then parentItem is not used. Otherwise
        /// the list is declared on parentItem before any child is built, and each ReportControl is
        /// appended in document order with its own children loaded.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> list = null;
            if (parentElement != null)
            {
                var nodes = (from no in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ReportControl) select no);
                {
                    list = new List<SclElement>();
                    parentItem.DeclareElement(SclDef.SCL_E_ReportControl, list, false);
                    foreach (var node in nodes)
                    {
                        SclElement childItem = CreateAndAddToList(parentItem, node, list);

                    }

                }
            }
            return list;
        }


    }
}
