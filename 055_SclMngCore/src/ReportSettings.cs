/*
 * Wraps ReportSettings elements of the SCL XML tree, exposing nine string attributes, the element
 * text and the Services parent. LoadAndCreateList walks the matching children of a parent
 * XElement, declares a list on the parent wrapper and passes each node to CreateAndAddToList. That
 * method sets up the attribute definitions, runs the constructor, which links the wrapper to its
 * parent, and inserts it into the list by reference or position. Duplicate feeds a deep copy of
 * the XML through the same path, and no child wrappers are created at any point.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class ReportSettings : SclElement
    {
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Hands the new text, with the change-set values, to SclOperation.EChange instead of
        /// setting XElement.Value.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(this.Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Each SclA property reads or writes one attribute by its SclDef name through the base
        /// accessors, as a string with no conversion.
        /// </summary>
        public String SclAbufTime
        {
            get { return GetAttribute(SclDef.SCL_A_bufTime); }
            set { SetAttribute(SclDef.SCL_A_bufTime, value); }
        }
        public String SclAcbName
        {
            get { return GetAttribute(SclDef.SCL_A_cbName); }
            set { SetAttribute(SclDef.SCL_A_cbName, value); }
        }
        public String SclAdatSet
        {
            get { return GetAttribute(SclDef.SCL_A_datSet); }
            set { SetAttribute(SclDef.SCL_A_datSet, value); }
        }
        public String SclAintgPd
        {
            get { return GetAttribute(SclDef.SCL_A_intgPd); }
            set { SetAttribute(SclDef.SCL_A_intgPd, value); }
        }
        public String SclAoptFields
        {
            get { return GetAttribute(SclDef.SCL_A_optFields); }
            set { SetAttribute(SclDef.SCL_A_optFields, value); }
        }
        public String SclAowner
        {
            get { return GetAttribute(SclDef.SCL_A_owner); }
            set { SetAttribute(SclDef.SCL_A_owner, value); }
        }
        public String SclAresvTms
        {
            get { return GetAttribute(SclDef.SCL_A_resvTms); }
            set { SetAttribute(SclDef.SCL_A_resvTms, value); }
        }
        public String SclArptID
        {
            get { return GetAttribute(SclDef.SCL_A_rptID); }
            set { SetAttribute(SclDef.SCL_A_rptID, value); }
        }
        public String SclAtrgOps
        {
            get { return GetAttribute(SclDef.SCL_A_trgOps); }
            set { SetAttribute(SclDef.SCL_A_trgOps, value); }
        }
        /// <summary>
        /// Returns null when the parent is missing or is not a Services instance.
        /// </summary>
        public SclMng.Core.Services GetServices()
        {
            return GetParent() as Services;
        }

        /// <summary>
        /// Deep-copies this element's XML and adds the copy to sclElement's list when given,
        /// otherwise to its own parent's list. The new wrapper's parent is the list's owner.
        /// Returns null when no parent or no declared list exists.
        /// </summary>
        public ReportSettings Duplicate(SclElement sclElement = null, ReportSettings reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            ReportSettings result = null;
            SclElement parent = (sclElement == null) ? (GetParent()) : (sclElement);
            if (parent != null)
            {
                List<SclElement> list = parent.GetList(SclDef.SCL_E_ReportSettings);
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
        /// The typed reference is chosen over referenceNoTyped, and the chosen one is passed to the
        /// base constructor together with positionReference. Registration with the parent happens
        /// only for a non-null parent, and OnCreated always runs last.
        /// </summary>
        public ReportSettings(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ReportSettings reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? (reference) : (referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }


        /// <summary>
        /// The manager is taken from parent, or from elementMng when parent is null. Without
        /// either, no wrapper is built and null is returned. The nine attribute definitions are
        /// added in the same order as the properties: bufTime, cbName, datSet, intgPd, optFields,
        /// owner, resvTms, rptID, trgOps.
        /// </summary>
        public static ReportSettings CreateAndAddToList(SclElement parent, XElement node, List<SclElement> reportSettingss = null, bool createXElement = false, ReportSettings reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ReportSettings result = null;
            SclElementMng mng = (parent != null) ? (parent.GetMng()) : (elementMng);
            if (mng != null)
            {
                SclAttributeDefinition sAD0 = null;
                List<SclAttributeDefinition> attrs = new List<SclAttributeDefinition>();
                if (attrs != null)
                {
                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_bufTime, true, null);
                    if (sAD0 != null)
                    {
                        attrs.Add(sAD0);
                        sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_cbName, true, null);
                        if (sAD0 != null)
                        {
                            attrs.Add(sAD0);
                            sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true, null);
                            if (sAD0 != null)
                            {
                                attrs.Add(sAD0);
                                sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_intgPd, true, null);
                                if (sAD0 != null)
                                {
                                    attrs.Add(sAD0);
                                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_optFields, true, null);
                                    if (sAD0 != null)
                                    {
                                        attrs.Add(sAD0);
                                        sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_owner, true, null);
                                        if (sAD0 != null)
                                        {
                                            attrs.Add(sAD0);
                                            sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_resvTms, true, null);
                                            if (sAD0 != null)
                                            {
                                                attrs.Add(sAD0);
                                                sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_rptID, true, null);
                                                if (sAD0 != null)
                                                {
                                                    attrs.Add(sAD0);
                                                    sAD0 = SclAttributeDefinition.Create(SclDef.SCL_A_trgOps, true, null);
                                                    if (sAD0 != null)
                                                    {
                                                        attrs.Add(sAD0);
                                                        result = new ReportSettings(mng, parent, node, attrs, createXElement, reference, positionReference, referenceNoTyped);
                                                        // Placement is skipped when reportSettingss is null.
                                                        // The wrapper is still returned and has already been
                                                        // attached to its parent by the constructor.
                                                        if (result != null && reportSettingss != null)
                                                        {
                                                            // The reference is looked up by IndexOf. For
                                                            // example, in [A, B, C] with reference A and After,
                                                            // index 0 becomes 1, giving [A, X, B, C]; with any
                                                            // other position the insert is at 0, giving [X, A,
                                                            // B, C]. A reference that is not in the list means
                                                            // no insert.
                                                            if (reference != null)
                                                            {
                                                                int index = reportSettingss.IndexOf(reference);
                                                                {
                                                                    if (index != -1)
                                                                    {
                                                                        if (positionReference == SclPosition.After)
                                                                        {
                                                                            index += 1;
                                                                        }
                                                                        reportSettingss.Insert(index, result);
                                                                    }
                                                                }
                                                            }
                                                            else
                                                            {
                                                                // Without a reference, After appends, Begin puts the
                                                                // item first, and any other position adds nothing to
                                                                // the list.
                                                                if (positionReference == SclPosition.After)
                                                                {
                                                                    reportSettingss.Add(result);
                                                                }
                                                                else if (positionReference == SclPosition.Begin)
                                                                {
                                                                    reportSettingss.Insert(0, result);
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
            }
            return result;
        }


        /// <summary>
        /// Returns null for a null parentElement; otherwise it returns a list declared on
        /// parentItem, which may be empty.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> list = null;
            if (parentElement != null)
            {
                var nodes = (from no in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ReportSettings) select no);
                {
                    list = new List<SclElement>();
                    // Passes a fourth argument, true, to DeclareElement, as ReadWrite does and
                    // unlike ProtNs and ReportControl. The list is declared before the loop, under
                    // the name Duplicate later passes to GetList.
                    parentItem.DeclareElement(SclDef.SCL_E_ReportSettings, list, false, true);
                    foreach (var node in nodes)
                    {
                        // Each node is wrapped with createXElement false and no reference, so it
                        // is appended and the list keeps the document order of the XML.
                        SclElement childItem = CreateAndAddToList(parentItem, node, list);
                    }
                }
            }
            return list;
        }


    }
}
