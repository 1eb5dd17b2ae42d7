/*
 * Turns the text of a GSE communication entry into numbers and keeps it as an SCL element tied to
 * its control block. PhyComAddress parses VLAN-ID and APPID as hexadecimal, VLAN priority as
 * decimal, a six-part MAC address and the minimum and maximum times, and yields null if any given
 * value fails to parse. GSE is created through CreateAndAddToList, which constructs it, places it
 * in its parent's list and only then loads its Text, Private, Address, MinTime and MaxTime
 * children. BuildExtension must run after that load: it links the GSEControl whose IED, LDevice
 * instance and name match, then builds the PhyComAddress from the single Address and time
 * children.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SclMng.Core
{
    /// <summary>
    /// The fields are set only by the private constructor, so every instance comes from Create,
    /// which returns null rather than a partly valid address.
    /// </summary>
    public class PhyComAddress
    {
        private uint VlanId;
        private uint VlanPriority = 4;
        private uint AppId;
        private uint[] MacAddress;
        private uint? MinTime = 0;
        private uint? MaxTime = 0;

        /// <summary>
        /// Fallback MAC bytes used by Create when no MAC text is given, and by ConvertMacAddress
        /// for entries the input array lacks; the array is public and its elements can be assigned,
        /// which would change both.
        /// </summary>
        public static readonly uint[] macAddressDefault = { 0x01, 0x0C, 0xCD, 0x1, 0x0, 0x0 };

        /// <summary>
        /// Stores its own six-element copy of macAddress, so later changes to the caller's array do
        /// not reach this object. An array longer than six throws from Array.Copy, while a shorter
        /// one leaves the remaining bytes zero; Create always passes six elements.
        /// </summary>
        private PhyComAddress(uint vlanId, uint vlanPriority, uint appId, uint[] macAddress, uint? minTime, uint? maxTime)
        {
            VlanId = vlanId;
            VlanPriority = vlanPriority;
            AppId = appId;
            MacAddress = new uint[6];
            Array.Copy(macAddress, MacAddress, macAddress.Length);
            MinTime = minTime;
            MaxTime = maxTime;
        }

        internal uint getVlanId() { return VlanId; }

        internal uint getVlanPriority() { return VlanPriority; }

        internal uint getAppId() { return AppId; }

        /// <summary>
        /// Hands out the stored array itself rather than a copy, so a caller that writes into it
        /// changes this address.
        /// </summary>
        internal uint[] getMacAddress() { return MacAddress; }

        internal uint? getMinTime() { return MinTime; }

        internal uint? getMaxTime() { return MaxTime; }

        /// <summary>
        /// Each argument may be null, which keeps that field's default: VLAN 0, priority 4, APPID
        /// 0, the default MAC and no min or max time. A non-null value that does not parse makes
        /// the whole result null. Because ok is combined with &amp;&amp;, parsing stops at the
        /// first failure and later strings are not examined.
        /// </summary>
        internal static PhyComAddress Create(string vlanIdStr, string vlanPriorityStr, string appIdStr, string macAddressStr, string minTimeStr, string maxTimeStr)
        {
            PhyComAddress pCA = null;
            uint vlanId = 0;
            uint vlanPriority = 4;
            uint appId = 0;
            uint[] macAddress = new uint[6];
            macAddressDefault.CopyTo(macAddress, 0);
            uint? minTime = null;
            uint? maxTime = null;

            bool ok = true;

            if (vlanIdStr != null)
                ok = ok && uint.TryParse(vlanIdStr, System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.CurrentCulture, out vlanId);

            if (vlanPriorityStr != null)
                ok = ok && uint.TryParse(vlanPriorityStr, out vlanPriority);

            if (appIdStr != null)
                ok = ok && uint.TryParse(appIdStr, System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.CurrentCulture, out appId);

            if (macAddressStr != null)
                ok = ok && TryConvertMacAddressString(macAddressStr, macAddress);

            if (minTimeStr != null)
            {
                decimal decValue = 0;
                // A clone of the current culture with '.' as its decimal separator, so a '.'
                // decimal point is accepted whatever the user's own separator is, while the shared
                // culture object stays untouched.
                System.Globalization.CultureInfo ci = (System.Globalization.CultureInfo)System.Globalization.CultureInfo.CurrentCulture.Clone();
                ci.NumberFormat.NumberDecimalSeparator = ".";
                // decimal.ToUInt32 drops the fraction, so "10.7" becomes 10; a value still below
                // zero after truncation, such as "-1", or above uint.MaxValue throws
                // OverflowException instead of clearing ok.
                if (decimal.TryParse(minTimeStr, System.Globalization.NumberStyles.Number, ci, out decValue))
                    minTime = decimal.ToUInt32(decValue);
                else ok = false;
            }

            if (maxTimeStr != null)
            {
                decimal decValue = 0;
                System.Globalization.CultureInfo ci = (System.Globalization.CultureInfo)System.Globalization.CultureInfo.CurrentCulture.Clone();
                ci.NumberFormat.NumberDecimalSeparator = ".";
                // Same parsing as the minimum time, with the same truncation and overflow
                // behaviour.
                if (decimal.TryParse(maxTimeStr, System.Globalization.NumberStyles.Number, ci, out decValue))
                    maxTime = decimal.ToUInt32(decValue);
                else ok = false;
            }

            if (ok) pCA = new PhyComAddress(vlanId, vlanPriority, appId, macAddress, minTime, maxTime);

            return pCA;
        }

        /// <summary>
        /// Builds an address from the default constants in SclDef with a minimum time of 10 and a
        /// maximum time of 1000; it returns null if any of those defaults fails to parse.
        /// </summary>
        internal static PhyComAddress Create()
        {
            return Create(SclDef.SCL_V_ConnectedAP_GSE_DefVlan, SclDef.SCL_V_ConnectedAP_GSE_DefVlanPriority,
                          SclDef.SCL_V_ConnectedAP_GSE_DefAppId, SclDef.SCL_V_ConnectedAP_GSE_DefMac, "10", "1000");
        }

        /// <summary>
        /// Splits on '-' or '_' and requires exactly six parts, each read as hexadecimal into
        /// macAddress[i]: "01-0C-CD-01-00-10" gives {1, 12, 205, 1, 0, 16}. Parts are not limited
        /// to one byte, so "1FF" is accepted as 511, and an empty part fails. macAddressStr must
        /// not be null and macAddress needs at least six slots; on failure the array may already
        /// hold some of the new values.
        /// </summary>
        public static bool TryConvertMacAddressString(string macAddressStr, uint[] macAddress)
        {
            bool ok = true;

            char[] sep = { '-', '_' };

            string[] subStr = macAddressStr.Split(sep);

            if (subStr.Count() != 6)
                ok = false;
            else
            {
                for (int i = 0; i < subStr.Count(); i++)
                {
                    ok = ok && uint.TryParse(subStr[i], System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.CurrentCulture, out macAddress[i]);
                }
            }

            return ok;
        }

        /// <summary>
        /// Formats six entries as uppercase hex joined by '-'; missing entries come from
        /// macAddressDefault, so {1, 12, 205} gives "01-0C-CD-01-00-00" and null gives the full
        /// default. "X2" sets only a minimum width, so 511 prints as "1FF".
        /// </summary>
        public static string ConvertMacAddress(uint[] macAddress)
        {
            char separator = '-';
            StringBuilder macAddressStrBld = new StringBuilder();

            uint maxLength = 6;

            for (int i = 0; i < maxLength; i++)
            {
                if (macAddress == null || i > macAddress.Length - 1)
                    macAddressStrBld.Append(macAddressDefault[i].ToString("X2"));
                else
                    macAddressStrBld.Append(macAddress[i].ToString("X2"));

                if (i != maxLength - 1) macAddressStrBld.Append(separator); // For last one, no separator
            }

            return macAddressStrBld.ToString();

        }
    }

    /// <summary>
    /// The child lists stay null until CreateAndAddToList loads them, so an instance built only
    /// through the constructor cannot use the Get, Add or Remove methods for its children.
    /// </summary>
    public class GSE : SclElement
    {
        /// <summary>
        /// Set by BuildExtension to the matching control block; null before that or when no block
        /// matches.
        /// </summary>
        private GSEControl LinkedGSEControl;
        /// <summary>
        /// Parsed Address and time values; null until SetPhyComAddress succeeds, which leaves the
        /// get accessors below returning null.
        /// </summary>
        private PhyComAddress PhyComAddress;

        #region Standalone elements

        /// <summary>
        /// Filled by CreateAndAddToList after construction; the Add and Remove methods edit these
        /// lists together with the element tree.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> Addresss;
        private List<SclElement> MinTimes;
        private List<SclElement> MaxTimes;

        #endregion

        #region Getters

        public GSEControl GetGSEControl()
        {
            return LinkedGSEControl;
        }

        public PhyComAddress GetPhyComAddress() { return PhyComAddress; }

        /// <summary>
        /// Runs at the end of the constructor, before the child lists exist, so it only clears the
        /// two derived links.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            LinkedGSEControl = null;
            PhyComAddress = null;
        }

        #endregion

        /// <summary>
        /// A match needs all three: the owning IED name equal to the ConnectedAP's iedName, the
        /// LDevice inst equal to ldInst, and the control block name equal to cbName; the first
        /// match wins.
        /// </summary>
        public override void BuildExtension()
        {
            LinkedGSEControl = null;

            // Any exception while walking the element chain is swallowed and leaves the link null;
            // the address is still parsed afterwards.
            try
            {
                foreach (GSEControl gSEControl in GetRoot().GetSCL().GetIED(GetConnectedAP().SclAiedName).
                    GetSclElemDescendants(SclDef.SCL_E_GSEControl))
                {
                    if (gSEControl.GetLN0().GetLDevice().GetServer().GetAccessPoint().GetIED().SclAname == GetConnectedAP().SclAiedName &&
                        gSEControl.GetLN0().GetLDevice().SclAinst == SclAldInst && gSEControl.SclAname == SclAcbName)
                    {
                        LinkedGSEControl = gSEControl;
                        break;
                    }
                }
            }
            catch
            {
            }

            SetPhyComAddress();

            base.BuildExtension();
        }

        /// <summary>
        /// Returns false when there is not exactly one Address child or when Create rejects a
        /// value. In the latter case PhyComAddress becomes null; with no single Address it keeps
        /// whatever value it already had. The times come from the single MinTime and MaxTime
        /// children, and a missing one passes null so that time stays unset.
        /// </summary>
        private bool SetPhyComAddress()
        {
            bool res = true;

            Address addr = GetAddress();
            P p;
            MinTime minTime = GetMinTime();
            MaxTime maxTime = GetMaxTime();

            if (addr != null)
            {
                // P values are looked up by their literal type names, and whatever GetP returns
                // goes straight to Create, where null keeps the default.
                string vlanIdStr = GetAddress().GetP("VLAN-ID", out p);
                string vlanPriorityStr = GetAddress().GetP("VLAN-PRIORITY", out p);
                string appIdStr = GetAddress().GetP("APPID", out p);
                string macAddressStr = GetAddress().GetP("MAC-Address", out p);
                PhyComAddress = SclMng.Core.PhyComAddress.Create(vlanIdStr, vlanPriorityStr, appIdStr, macAddressStr, (minTime != null) ? minTime.GetValue() : null, (maxTime != null) ? maxTime.GetValue() : null);
                if (PhyComAddress == null)
                    res = false;
            }
            else
            {
                res = false;
            }

            return res;
        }

        /// <summary>
        /// Null here means no parsed address, not a zero value; the priority, APPID and time
        /// getters below follow the same rule.
        /// </summary>
        public uint? getVlanId()
        {
            uint? retVal = null;

            if (PhyComAddress != null)
                retVal = PhyComAddress.getVlanId();

            return retVal;
        }

        public uint? getVlanPriority()
        {
            uint? retVal = null;

            if (PhyComAddress != null)
                retVal = PhyComAddress.getVlanPriority();

            return retVal;
        }

        public uint? getAppId()
        {
            uint? retVal = null;

            if (PhyComAddress != null)
                retVal = PhyComAddress.getAppId();

            return retVal;
        }

        /// <summary>
        /// Unlike the other getters, falls back to a new array with the default MAC bytes rather
        /// than null, so callers always get six entries; when an address exists the stored array
        /// itself is returned.
        /// </summary>
        public uint[] getMacAddress()
        {
            uint[] retVal = { 0x01, 0x0C, 0xCD, 0x1, 0x0, 0x0 };

            if (PhyComAddress != null)
                retVal = PhyComAddress.getMacAddress();

            return retVal;
        }

        public uint? getMinTime()
        {
            uint? retVal = null;

            if (PhyComAddress != null) retVal = PhyComAddress.getMinTime();

            return retVal;
        }

        public uint? getMaxTime()
        {
            uint? retVal = null;

            if (PhyComAddress != null) retVal = PhyComAddress.getMaxTime();

            return retVal;
        }

        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Goes through SclOperation.EChange with this element's change-set value and number
            // rather than writing the XElement directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        #region Semantic Traversal Methods

        /// <summary>
        /// cbName and ldInst are the keys BuildExtension matches against the GSEControl name and
        /// its LDevice inst.
        /// </summary>
        public string SclAcbName
        {
            get => GetAttribute(SclDef.SCL_A_cbName);
            set => SetAttribute(SclDef.SCL_A_cbName, value);
        }

        public string SclAdesc
        {
            get => GetAttribute(SclDef.SCL_A_desc);
            set => SetAttribute(SclDef.SCL_A_desc, value);
        }

        public string SclAldInst
        {
            get => GetAttribute(SclDef.SCL_A_ldInst);
            set => SetAttribute(SclDef.SCL_A_ldInst, value);
        }

        /// <summary>
        /// Null when the parent is not a ConnectedAP; BuildExtension then fails inside its try
        /// block and sets no link.
        /// </summary>
        public ConnectedAP GetConnectedAP() { return GetParent() as ConnectedAP; }

        /// <summary>
        /// Creates a new XML child (createXElement is true) and inserts it into Texts relative to
        /// reference; the other Add methods follow the same pattern for their own lists.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Removes from the typed list first and then from the element tree through RemoveChild;
        /// the other Remove methods keep this order.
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

        public Address AddAddress(XElement node, Address reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Address.CreateAndAddToList(this, node, Addresss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveAddress(Address address)
        {
            Addresss.Remove(address);
            SclElement parent = GetParent();
            return (RemoveChild(address));
        }

        public MinTime AddMinTime(XElement node, MinTime reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return MinTime.CreateAndAddToList(this, node, MinTimes, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveMinTime(MinTime minTime)
        {
            MinTimes.Remove(minTime);
            SclElement parent = GetParent();
            return (RemoveChild(minTime));
        }

        public MaxTime AddMaxTime(XElement node, MaxTime reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return MaxTime.CreateAndAddToList(this, node, MaxTimes, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveMaxTime(MaxTime maxTime)
        {
            MaxTimes.Remove(maxTime);
            SclElement parent = GetParent();
            return (RemoveChild(maxTime));
        }

        /// <summary>
        /// Returns null both when there is no Text child and when there are several.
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
        /// Exactly one Address is needed; with two, this returns null and SetPhyComAddress builds
        /// nothing.
        /// </summary>
        public Address GetAddress()
        {
            Address address = null;

            if (Addresss.Count == 1)
                address = Addresss.First() as Address;

            return address;
        }

        /// <summary>
        /// Same one-only rule as GetAddress; GetMaxTime below applies it too.
        /// </summary>
        public MinTime GetMinTime()
        {
            MinTime minTime = null;

            if (MinTimes.Count == 1)
                minTime = MinTimes.First() as MinTime;

            return minTime;
        }

        public MaxTime GetMaxTime()
        {
            MaxTime maxTime = null;

            if (MaxTimes.Count == 1)
                maxTime = MaxTimes.First() as MaxTime;

            return maxTime;
        }



        #endregion

        #region Duplicate methods

        /// <summary>
        /// Deep-copies this element's XML and adds the copy to the GSE list of sclElement, or of
        /// this element's parent when sclElement is null; returns null if that owner has no
        /// declared GSE list. The copy has no links until BuildExtension runs on it.
        /// </summary>
        public GSE Duplicate(SclElement sclElement = null, GSE reference = null, SclPosition positionReference = SclPosition.After)
        {
            GSE item = null;

            SclElement item2 = sclElement == null ? GetParent() : sclElement;

            if (item2 != null)
            {
                List<SclElement> list = item2.GetList(SclDef.SCL_E_GSE);

                if (list != null)
                {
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
        /// reference wins over referenceNoTyped as the placement anchor given to the base. The
        /// element registers with its parent through AddChild before OnCreated clears the derived
        /// links.
        /// </summary>
        public GSE(SclElementMng sclMng,
            SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            GSE reference = null, SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) :
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement,
                 reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
                GetParent().AddChild(this, 0);

            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when neither parent nor elementMng supplies a manager. With a reference
        /// found in gSEs, After inserts just behind it and Before just ahead, so [A, B] with
        /// reference A and After becomes [A, new, B]; a reference not in the list leaves the list
        /// unchanged, though the element is still created. With no reference, After appends and
        /// Before inserts at the front.
        /// </summary>
        public static GSE CreateAndAddToList(
            SclElement parent, XElement node,
            List<SclElement> gSEs = null,
            bool createXElement = false,
            GSE reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null,
            SclElement referenceNoTyped = null)
        {
            GSE gSE = null;

            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributesDefinitionList = new List<SclAttributeDefinition>();

                if (sclAttributesDefinitionList != null)
                {
                    // Declares the three attributes this element carries: cbName, desc and ldInst.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_cbName, true);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributesDefinitionList.Add(sclAttributeDefinition);

                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributesDefinitionList.Add(sclAttributeDefinition);

                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributesDefinitionList.Add(sclAttributeDefinition);

                                gSE = new GSE(sclMng,
                                    parent, node, sclAttributesDefinitionList,
                                    createXElement,
                                    reference, positionReference, referenceNoTyped);

                                if (gSE != null)
                                {
                                    if (gSEs != null)
                                    {
                                        if (reference != null)
                                        {
                                            int index = gSEs.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclPosition.After)
                                                    index++;

                                                gSEs.Insert(index, gSE);
                                            }
                                        }
                                        else if (positionReference == SclPosition.After)
                                        {
                                            gSEs.Add(gSE);
                                        }
                                        else if (positionReference == SclPosition.Before)
                                        {
                                            gSEs.Insert(0, gSE);
                                        }
                                    }

                                    // Children are loaded only after the element exists and is
                                    // listed, since each loader takes gSE as parent; GetAddress
                                    // and the other getters depend on these lists being non-null.
                                    gSE.Texts = Text.LoadAndCreateList(node, gSE);
                                    gSE.Privates = Private.LoadAndCreateList(node, gSE);
                                    gSE.Addresss = Address.LoadAndCreateList(node, gSE);
                                    gSE.MinTimes = MinTime.LoadAndCreateList(node, gSE);
                                    gSE.MaxTimes = MaxTime.LoadAndCreateList(node, gSE);
                                }
                            }
                        }
                    }
                }
            }

            return gSE;
        }

        /// <summary>
        /// Returns null if parentElement is null; otherwise a list, possibly empty, of the direct
        /// GSE children in the SCL namespace. The list is declared on parentItem before it is
        /// filled, which is how GetList, used by Duplicate, finds it later.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> gSEs = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> gSEElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GSE);

                gSEs = new List<SclElement>();

                parentItem.DeclareElement(SclDef.SCL_E_GSE, gSEs);

                foreach (XElement gSEElement in gSEElements)
                {
                    CreateAndAddToList(parentItem, gSEElement, gSEs);
                }
            }

            return gSEs;
        }

        #endregion
    }
}
