/*
 * Wraps an SMVsc element whose parent is read back as Services. It exposes five string attribute
 * properties (delivery, deliveryConf, max, rSV, sv) and has no child collections.
 * LoadAndCreateList turns each matching child of a parent XElement into an item through
 * CreateAndAddToList, which registers the attribute definitions, constructs the item and places it
 * in the list. Duplicate passes a deep copy of this element's XML through the same method.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class SMVsc : SclElement
    {
        /// <summary>
        /// Returns the concatenated descendant text of the element, not any attribute value.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAdelivery
        {
            get { return GetAttribute(SclDef.SCL_A_delivery); }
            set { SetAttribute(SclDef.SCL_A_delivery, value); }
        }

        public string SclAdeliveryConf
        {
            get { return GetAttribute(SclDef.SCL_A_deliveryConf); }
            set { SetAttribute(SclDef.SCL_A_deliveryConf, value); }
        }

        public string SclAmax
        {
            get { return GetAttribute(SclDef.SCL_A_max); }
            set { SetAttribute(SclDef.SCL_A_max, value); }
        }

        public string SclArSV
        {
            get { return GetAttribute(SclDef.SCL_A_rSV); }
            set { SetAttribute(SclDef.SCL_A_rSV, value); }
        }

        public string SclAsv
        {
            get { return GetAttribute(SclDef.SCL_A_sv); }
            set { SetAttribute(SclDef.SCL_A_sv, value); }
        }

        public Services GetServices()
        {
            return GetParent() as Services;
        }

        public SMVsc Duplicate(SclElement sclElement = null, SMVsc reference = null, SclPosition positionReference = SclPosition.After)
        {
            SMVsc item = null;
            // The copy defaults to this element's parent as host; if sclElement and the parent are
            // both null, the result is null.
            var host = sclElement == null ? GetParent() : sclElement;
            if (host != null)
            {
                var sMVscs = host.GetList(SclDef.SCL_E_SMVsc);
                if (sMVscs != null)
                {
                    // The deep copy means edits to the duplicate never touch the source XML.
                    var node = new XElement(this.GetXElement());
                    if (node != null)
                        item = CreateAndAddToList(host, node, sMVscs, true, reference, positionReference);
                }
            }
            return item;
        }

        public SMVsc(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            SMVsc reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? (SclElement)reference : referenceNoTyped, positionReference)
        {
            // Attaching to the parent happens inside the constructor, so an item has a parent link
            // even when CreateAndAddToList later places it in no list.
            if (parent != null)
                GetParent().AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static SMVsc CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sMVscs = null, bool createXElement = false,
            SMVsc reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            SMVsc item = null;
            // The manager is taken from the parent, else from elementMng; a null manager gives a
            // null result.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sAD = null;
                var lAD = new List<SclAttributeDefinition>();
                if (lAD != null)
                {
                    // Five definitions are built in property order; if any Create returns null, no
                    // item is constructed.
                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_delivery);
                    if (sAD != null)
                    {
                        lAD.Add(sAD);
                        sAD = SclAttributeDefinition.Create(SclDef.SCL_A_deliveryConf);
                        if (sAD != null)
                        {
                            lAD.Add(sAD);
                            sAD = SclAttributeDefinition.Create(SclDef.SCL_A_max);
                            if (sAD != null)
                            {
                                lAD.Add(sAD);
                                sAD = SclAttributeDefinition.Create(SclDef.SCL_A_rSV);
                                if (sAD != null)
                                {
                                    lAD.Add(sAD);
                                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_sv);
                                    if (sAD != null)
                                    {
                                        lAD.Add(sAD);

                                        item = new SMVsc(mng, parent, node, lAD, createXElement, reference, positionReference, referenceNoTyped);

                                        // Placement needs both a created item and a list;
                                        // afterwards nothing is loaded, because SMVsc keeps no
                                        // child lists.
                                        if (item != null && sMVscs != null)
                                        {
                                            if (reference != null)
                                            {
                                                // Example: list [M, N] with reference M at index 0.
                                                // After inserts at 1, giving [M, X, N]; Before
                                                // inserts at 0, giving [X, M, N]. A reference not
                                                // found gives -1 and skips insertion.
                                                var index = sMVscs.IndexOf(reference);
                                                if (index != -1)
                                                {
                                                    if (positionReference == SclPosition.After)
                                                        index++;
                                                    sMVscs.Insert(index, item);
                                                }
                                            }
                                            else
                                            if (positionReference == SclPosition.After)
                                                sMVscs.Add(item);
                                            else
                                              if (positionReference == SclPosition.Before)
                                                sMVscs.Insert(0, item);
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
            List<SclElement> sMVscs = null;
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace named SMVsc are matched.
                var x = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SMVsc);
                sMVscs = new List<SclElement>();
                // The list is declared before it is filled, so parentItem sees every item added
                // below; a null parentElement yields null.
                parentItem.DeclareElement(SclDef.SCL_E_SMVsc, sMVscs, false, true);
                if (sMVscs != null)
                {
                    foreach (var node in x)
                        CreateAndAddToList(parentItem, node, sMVscs);
                }
            }
            return sMVscs;
        }
    }
}
