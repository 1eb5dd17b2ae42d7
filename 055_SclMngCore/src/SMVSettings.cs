/*
 * Wraps an SMVSettings element whose parent is read back as Services. It exposes nine attributes
 * (cbName, datSet, nofASDU, optFields, pdcTimeStamp, samplesPerSec, smpRate, svID, synchSrcId) as
 * string properties and keeps three child collections: SmpRate, SamplesPerSec and SecPerSamples.
 * LoadAndCreateList passes each matching child of a parent XElement to CreateAndAddToList. That
 * method registers the nine attribute definitions, constructs the item, places it in the shared
 * list and only then loads the three child collections. Duplicate sends a deep copy of this
 * element's XML down the same path, so copied and loaded items end up in the same shape.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// SmpRates, SamplesPerSecs and SecPerSampless are null until CreateAndAddToList assigns them,
    /// so the Add, Remove and Get members below need an item created through it.
    /// </summary>
    public class SMVSettings : SclElement
    {
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> SmpRates;
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> SamplesPerSecs;
        /// <summary>
        /// 0*
        /// </summary>
        private List<SclElement> SecPerSampless;

        public string GetValue()
        {
            // Returns all descendant text joined together; it is empty when the element holds no
            // text.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Edits go through SclOperation.EChange together with this element's change-set value
            // and number.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAcbName
        {
            // Every property here is a plain string; none of them parses or range-checks its
            // value, so nofASDU or smpRate are stored exactly as written.
            get { return GetAttribute(SclDef.SCL_A_cbName); }
            set { SetAttribute(SclDef.SCL_A_cbName, value); }
        }

        public string SclAdatSet
        {
            get { return GetAttribute(SclDef.SCL_A_datSet); }
            set { SetAttribute(SclDef.SCL_A_datSet, value); }
        }

        public string SclAnofASDU
        {
            get { return GetAttribute(SclDef.SCL_A_nofASDU); }
            set { SetAttribute(SclDef.SCL_A_nofASDU, value); }
        }

        public string SclAoptFields
        {
            get { return GetAttribute(SclDef.SCL_A_optFields); }
            set { SetAttribute(SclDef.SCL_A_optFields, value); }
        }

        public string SclApdcTimeStamp
        {
            get { return GetAttribute(SclDef.SCL_A_pdcTimeStamp); }
            set { SetAttribute(SclDef.SCL_A_pdcTimeStamp, value); }
        }

        public string SclAsamplesPerSec
        {
            get { return GetAttribute(SclDef.SCL_A_samplesPerSec); }
            set { SetAttribute(SclDef.SCL_A_samplesPerSec, value); }
        }

        public string SclAsmpRate
        {
            get { return GetAttribute(SclDef.SCL_A_smpRate); }
            set { SetAttribute(SclDef.SCL_A_smpRate, value); }
        }

        public string SclAsvID
        {
            get { return GetAttribute(SclDef.SCL_A_svID); }
            set { SetAttribute(SclDef.SCL_A_svID, value); }
        }

        public string SclAsynchSrcId
        {
            get { return GetAttribute(SclDef.SCL_A_synchSrcId); }
            set { SetAttribute(SclDef.SCL_A_synchSrcId, value); }
        }

        public Services GetServices()
        {
            // Null when there is no parent or the parent is another element type.
            return GetParent() as Services;
        }

        public SmpRate AddSmpRate(XElement node, SmpRate reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            // Passes createXElement true, unlike LoadAndCreateList, which uses the default false
            // for nodes read from existing XML.
            return SmpRate.CreateAndAddToList(this, node, SmpRates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSmpRate(SmpRate smpRate)
        {
            // Removing an item not in the list leaves the list unchanged, but RemoveChild still
            // runs and its XElement result is returned.
            SmpRates.Remove(smpRate);
            return RemoveChild(smpRate);
        }

        public SamplesPerSec AddSamplesPerSec(XElement node, SamplesPerSec reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            return SamplesPerSec.CreateAndAddToList(this, node, SamplesPerSecs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSamplesPerSec(SamplesPerSec samplesPerSec)
        {
            SamplesPerSecs.Remove(samplesPerSec);
            return RemoveChild(samplesPerSec);
        }

        public SecPerSamples AddSecPerSamples(XElement node, SecPerSamples reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
        {
            return SecPerSamples.CreateAndAddToList(this, node, SecPerSampless, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSecPerSamples(SecPerSamples secPerSamples)
        {
            SecPerSampless.Remove(secPerSamples);
            return RemoveChild(secPerSamples);
        }

        public System.Collections.ObjectModel.ReadOnlyCollection<SmpRate> GetSmpRates()
        {
            // Builds a new list, so the read-only result is a snapshot: later additions to
            // SmpRates do not appear in it, and a non-SmpRate entry appears as null.
            var lx = new List<SmpRate>();
            foreach (var x in SmpRates)
            {
                lx.Add(x as SmpRate);
            }
            return lx.AsReadOnly();
        }

        public System.Collections.ObjectModel.ReadOnlyCollection<SamplesPerSec> GetSamplesPerSecs()
        {
            // Same snapshot behaviour as GetSmpRates, over SamplesPerSecs.
            var lx = new List<SamplesPerSec>();
            foreach (var x in SamplesPerSecs)
            {
                lx.Add(x as SamplesPerSec);
            }
            return lx.AsReadOnly();
        }

        public System.Collections.ObjectModel.ReadOnlyCollection<SecPerSamples> GetSecPerSampless()
        {
            // Same snapshot behaviour, over SecPerSampless.
            var lx = new List<SecPerSamples>();
            foreach (var x in SecPerSampless)
            {
                lx.Add(x as SecPerSamples);
            }
            return lx.AsReadOnly();
        }

        public SMVSettings Duplicate(SclElement sclElement = null, SMVSettings reference = null, SclPosition positionReference = SclPosition.After)
        {
            SMVSettings item = null;
            // A plain Duplicate() adds a sibling copy under this element's parent; passing
            // sclElement copies into that host instead.
            var host = sclElement == null ? GetParent() : sclElement;
            if (host != null)
            {
                // Null when the host has no list under the SMVSettings name, in which case nothing
                // is created.
                var sMVSettingss = host.GetList(SclDef.SCL_E_SMVSettings);
                if (sMVSettingss != null)
                {
                    // Deep copy of the XML, attributes and children included; it is passed with
                    // createXElement true.
                    var node = new XElement(this.GetXElement());
                    if (node != null)
                        item = CreateAndAddToList(host, node, sMVSettingss, true, reference, positionReference);
                }
            }
            return item;
        }

        public SMVSettings(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SMVSettings reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? (SclElement)reference : referenceNoTyped, positionReference)
        {
            // With a parent, the item registers itself as that parent's child before OnCreated
            // runs; referenceNoTyped reaches the base only when reference is null.
            if (parent != null)
                GetParent().AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static SMVSettings CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sMVSettingss = null,
            bool createXElement = false, SMVSettings reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SMVSettings item = null;
            // The parent's manager wins; elementMng matters only for parentless items, and without
            // any manager the method returns null.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sAD = null;
                var lAD = new List<SclAttributeDefinition>();
                if (lAD != null)
                {
                    // Definitions are added in the same order as the properties above; a null from
                    // any Create call stops the chain and leaves the result null.
                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_cbName);
                    if (sAD != null)
                    {
                        lAD.Add(sAD);
                        sAD = SclAttributeDefinition.Create(SclDef.SCL_A_datSet);
                        if (sAD != null)
                        {
                            lAD.Add(sAD);
                            sAD = SclAttributeDefinition.Create(SclDef.SCL_A_nofASDU);
                            if (sAD != null)
                            {
                                lAD.Add(sAD);
                                sAD = SclAttributeDefinition.Create(SclDef.SCL_A_optFields);
                                if (sAD != null)
                                {
                                    lAD.Add(sAD);
                                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_pdcTimeStamp);
                                    if (sAD != null)
                                    {
                                        lAD.Add(sAD);
                                        sAD = SclAttributeDefinition.Create(SclDef.SCL_A_samplesPerSec);
                                        if (sAD != null)
                                        {
                                            lAD.Add(sAD);
                                            sAD = SclAttributeDefinition.Create(SclDef.SCL_A_smpRate);
                                            if (sAD != null)
                                            {
                                                lAD.Add(sAD);
                                                sAD = SclAttributeDefinition.Create(SclDef.SCL_A_svID);
                                                if (sAD != null)
                                                {
                                                    lAD.Add(sAD);
                                                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_synchSrcId);
                                                    if (sAD != null)
                                                    {
                                                        lAD.Add(sAD);

                                                        item = new SMVSettings(mng, parent, node, lAD, createXElement, reference, positionReference, referenceNoTyped);

                                                        if (item != null)
                                                        {
                                                            // With no list passed, the item is still constructed
                                                            // and, given a parent, attached to it, but no list
                                                            // tracks it.
                                                            if (sMVSettingss != null)
                                                            {
                                                                if (reference != null)
                                                                {
                                                                    // Example: list [S0, S1] with reference S1 at index
                                                                    // 1. After raises the index to 2 and appends, giving
                                                                    // [S0, S1, X]; Before inserts at 1, giving [S0, X,
                                                                    // S1]. If IndexOf returns -1, the item is not
                                                                    // inserted.
                                                                    var index = sMVSettingss.IndexOf(reference);
                                                                    if (index != -1)
                                                                    {
                                                                        if (positionReference == SclPosition.After)
                                                                            index++;
                                                                        sMVSettingss.Insert(index, item);
                                                                    }
                                                                }
                                                                else
                                                                if (positionReference == SclPosition.After)
                                                                    sMVSettingss.Add(item);
                                                                else
                                                                  if (positionReference == SclPosition.Before)
                                                                    sMVSettingss.Insert(0, item);
                                                            }
                                                            // The child collections are filled from the same
                                                            // node the item wraps, after placement, whether or
                                                            // not a list was given.
                                                            item.SmpRates = SmpRate.LoadAndCreateList(node, item);
                                                            item.SamplesPerSecs = SamplesPerSec.LoadAndCreateList(node, item);
                                                            item.SecPerSampless = SecPerSamples.LoadAndCreateList(node, item);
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
            return item;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sMVSettingss = null;
            if (parentElement != null)
            {
                // Elements reads only direct children whose qualified name is the SCL namespace
                // plus SMVSettings.
                var x = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SMVSettings);
                sMVSettingss = new List<SclElement>();
                // The list is declared on parentItem while still empty, so that parent holds the
                // instance that CreateAndAddToList fills.
                parentItem.DeclareElement(SclDef.SCL_E_SMVSettings, sMVSettingss, false, true);
                if (sMVSettingss != null)
                {
                    foreach (var node in x)
                        CreateAndAddToList(parentItem, node, sMVSettingss);
                }
            }
            return sMVSettingss;
        }
    }
}
