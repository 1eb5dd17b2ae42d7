/*
 * Wraps a SubNetwork element of the SCL namespace, keeping its Text, Private, BitRate and
 * ConnectedAP children as lists and exposing the desc, name and type attributes. LoadAndCreateList
 * on the parent's XML builds each SubNetwork through CreateAndAddToList. Its constructor joins the
 * parent's children before the four child lists are read from the same XML. ConnectedAPs are found
 * by the pair of access point name and IED name. AddConnectedAP can build a new one from an
 * AccessPoint and runs its BuildExtension before returning it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Collections.ObjectModel;
using NLog;

namespace SclMng.Core
{
    public class SubNetwork : SclElement
    {
        /// <summary>
        /// Assigned in CreateAndAddToList after construction; the typed getters below turn entries
        /// into their own classes with as.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> BitRates;
        private List<SclElement> ConnectedAPs;

        /// <summary>
        /// Both apName and iedName must match; the first ConnectedAP with that pair is returned,
        /// and null is returned when none matches.
        /// </summary>
        public ConnectedAP GetConnectedAP(string apname, string iedname)
        {
            return ConnectedAPs.Find(x => ((ConnectedAP)x).SclAapName == apname && ((ConnectedAP)x).SclAiedName == iedname) as ConnectedAP;
        }

        /// <summary>
        /// The iedName comes from the IED that owns the access point, and the apName from the
        /// access point's own name. The new element is appended to ConnectedAPs because the
        /// overload is called with no reference and After. BuildExtension is then called on the
        /// result before it is returned.
        /// </summary>
        public ConnectedAP AddConnectedAP(AccessPoint ap)
        {
            XElement xcAP = new XElement(SclDef.ns_scl + SclDef.SCL_E_ConnectedAP,
                new XAttribute(SclDef.SCL_A_iedName, ap.GetIED().SclAname),
                new XAttribute(SclDef.SCL_A_apName, ap.SclAname)
            );
            ConnectedAP cAP = AddConnectedAP(xcAP);
            cAP.BuildExtension();
            return cAP;
        }


        /// <summary>
        /// Returns concatenated descendant text, not an attribute.
        /// </summary>
        public string GetValue()
        {
            return this.GetXElement().Value;
        }


        /// <summary>
        /// Goes through SclOperation.EChange with this element's change-set value and number.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, this.GetSclChangeSetValue(), this.GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Each property reads and writes one attribute; the three names match the definitions
        /// built in CreateAndAddToList.
        /// </summary>
        public string SclAdesc
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_desc, value);
            }
        }
        public string SclAname
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_name);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_name, value);
            }
        }
        public string SclAtype
        {
            get
            {
                return this.GetAttribute(SclDef.SCL_A_type);
            }
            set
            {
                this.SetAttribute(SclDef.SCL_A_type, value);
            }
        }

        /// <summary>
        /// Returns the parent only when it is a Communication; otherwise it returns null.
        /// </summary>
        public Communication GetCommunication()
        {
            return GetParent() as Communication;
        }

        /// <summary>
        /// Wraps an existing node with createXElement true; referenceNoTyped serves as the anchor
        /// when reference is null.
        /// </summary>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Removes the Text from the Texts list and then from the children, returning the XElement
        /// that RemoveChild gives back.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            GetParent();
            return this.RemoveChild(text);
        }

        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            GetParent();
            return this.RemoveChild(@private);
        }

        /// <summary>
        /// Attaches an existing BitRate node. A second BitRate makes GetBitRate return null.
        /// </summary>
        public BitRate AddBitRate(XElement node, BitRate reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return BitRate.CreateAndAddToList(this, node, BitRates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveBitRate(BitRate bitRate)
        {
            BitRates.Remove(bitRate);
            GetParent();
            return this.RemoveChild(bitRate);
        }

        /// <summary>
        /// The given node is added as is, without the BuildExtension call that the AccessPoint
        /// overload makes.
        /// </summary>
        public ConnectedAP AddConnectedAP(XElement node, ConnectedAP reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return ConnectedAP.CreateAndAddToList(this, node, ConnectedAPs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConnectedAP(ConnectedAP connectedAP)
        {
            ConnectedAPs.Remove(connectedAP);
            GetParent();
            return this.RemoveChild(connectedAP);
        }

        /// <summary>
        /// Returns a Text only when exactly one is present.
        /// </summary>
        public Text GetText()
        {
            Text o = null;
            if (Texts.Count == 1)
            {
                o = Texts.First() as Text;
            }
            return o;
        }

        /// <summary>
        /// Returns a fresh read-only snapshot on each call; a non-Private entry becomes null.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> o = new List<Private>();
            foreach (SclElement sclElement in Privates)
            {
                o.Add(sclElement as Private);
            }
            return o.AsReadOnly();
        }

        /// <summary>
        /// Returns null both when there is no BitRate and when there are two or more; only a single
        /// entry is returned.
        /// </summary>
        public BitRate GetBitRate()
        {
            BitRate o = null;
            if (BitRates.Count == 1)
            {
                o = BitRates.First() as BitRate;
            }
            return o;
        }

        /// <summary>
        /// Each call copies the list, so ConnectedAPs added afterwards are not in a collection
        /// already returned.
        /// </summary>
        public ReadOnlyCollection<ConnectedAP> GetConnectedAPs()
        {
            List<ConnectedAP> o = new List<ConnectedAP>();
            foreach (SclElement sclElement in ConnectedAPs)
            {
                o.Add(sclElement as ConnectedAP);
            }
            return o.AsReadOnly();
        }

        /// <summary>
        /// The copy includes every ConnectedAP and is attached to sclElement, else to this
        /// element's parent.
        /// </summary>
        public SubNetwork Duplicate(SclElement sclElement = null, SubNetwork reference = null, SclPosition positionReference = SclPosition.After)
        {
            SubNetwork o = null;
            SclElement p = sclElement == null ? GetParent() : sclElement;
            if (p != null)
            {
                // The target must have declared a SubNetwork list through LoadAndCreateList;
                // otherwise the copy is not made and null is returned.
                List<SclElement> se = p.GetList(SclDef.SCL_E_SubNetwork);
                if (se != null)
                {
                    // The copy carries every descendant element, so CreateAndAddToList rebuilds
                    // the new SubNetwork's BitRate and ConnectedAP objects from it.
                    XElement xelement = new XElement(this.GetXElement());
                    if (xelement != null)
                    {
                        o = SubNetwork.CreateAndAddToList(p, xelement, se, true, reference, positionReference, null, null);
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// Passes reference, or referenceNoTyped when reference is null, to the base as the
        /// position anchor. It joins the parent's children before OnCreated.
        /// </summary>
        public SubNetwork(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SubNetwork reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            this.OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when no manager comes from parent or elementMng. It builds definitions for
        /// desc, name and type on each call.
        /// </summary>
        public static SubNetwork CreateAndAddToList(SclElement parent, XElement node, List<SclElement> subNetworks = null,
            bool createXElement = false, SubNetwork reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SubNetwork o = null;
            SclElementMng sMng = parent != null ? parent.GetMng() : elementMng;

            if (sMng != null)
            {
                SclAttributeDefinition sad;
                List<SclAttributeDefinition> attrDefs = new List<SclAttributeDefinition>();
                if (attrDefs != null)
                {
                    sad = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sad != null)
                    {
                        attrDefs.Add(sad);
                        sad = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
                        if (sad != null)
                        {
                            attrDefs.Add(sad);
                            sad = SclAttributeDefinition.Create(SclDef.SCL_A_type, true);
                            if (sad != null)
                            {
                                attrDefs.Add(sad);
                                o = new SubNetwork(sMng, parent, node, attrDefs, createXElement, reference, positionReference, referenceNoTyped);
                                if (o != null)
                                {
                                    if (subNetworks != null)
                                    {
                                        // A found reference at index i inserts at i+1 for After
                                        // and at i for Before; for [N1, N2] with reference N2 and
                                        // Before, the result is [N1, X, N2]. A reference missing
                                        // from the list leaves the new object unlisted. Without a
                                        // reference, After appends and Before inserts first.
                                        if (reference != null)
                                        {
                                            int index = subNetworks.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclElement.SclPosition.After)
                                                {
                                                    index++;
                                                }
                                                subNetworks.Insert(index, o);
                                            }
                                        }
                                        else if (positionReference == SclElement.SclPosition.After)
                                        {
                                            subNetworks.Add(o);
                                        }
                                        else if (positionReference == SclElement.SclPosition.Before)
                                        {
                                            subNetworks.Insert(0, o);
                                        }
                                    }
                                    // All four child lists are read from the same node once the
                                    // SubNetwork is placed. ConnectedAPs loaded here get no
                                    // BuildExtension call from this method.
                                    o.Texts = Text.LoadAndCreateList(node, o);
                                    o.Privates = Private.LoadAndCreateList(node, o);
                                    o.BitRates = BitRate.LoadAndCreateList(node, o);
                                    o.ConnectedAPs = ConnectedAP.LoadAndCreateList(node, o);
                                }
                            }
                        }
                    }
                }
            }
            return o;
        }

        /// <summary>
        /// Returns null for a null parentElement. Otherwise the list is declared on parentItem
        /// first, then each existing SubNetwork is built with createXElement false, in document
        /// order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> o = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> pElements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SubNetwork);
                o = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_SubNetwork, o);
                foreach (XElement pElement in pElements)
                {
                    CreateAndAddToList(parentItem, pElement, o, false);
                }
            }
            return o;
        }

    }
}
