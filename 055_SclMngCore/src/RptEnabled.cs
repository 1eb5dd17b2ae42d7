/*
 * Builds RptEnabled objects from XML and keeps them in an ordered list owned by the parent item.
 * LoadAndCreateList finds each RptEnabled child of a parent XElement, registers an empty list on
 * the parent item with DeclareElement, then passes every node to CreateAndAddToList. That method
 * defines the desc and max attributes and runs the constructor. It then places the new object in
 * the list relative to an optional reference and loads its Text, Private and ClientLN children
 * from the same node into the fields declared in the other part of the class.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class RptEnabled
    {

        // Constructor

        public RptEnabled(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition= null, bool createXElement= false, RptEnabled reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base constructor has already received the typed reference, or referenceNoTyped
            // when that is null, as its position anchor; registration with the parent runs before
            // OnCreated.
            if (parent != null)
                GetParent().AddChild(this, 0);
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when neither parent nor elementMng supplies a manager, or when an attribute
        /// definition cannot be created. List placement uses only the typed reference: with list
        /// [A, B, C] and reference B, After gives index 1 + 1 = 2 and [A, B, new, C], while Before
        /// gives index 1 and [A, new, B, C]. A reference missing from the list leaves the new
        /// object out of the list. With no reference, After appends, Before inserts at the front,
        /// and any other position leaves the list untouched.
        /// </summary>
        public static RptEnabled CreateAndAddToList(SclElement parent, XElement node, List<SclElement> rptEnableds= null, bool createXElement= false, RptEnabled reference= null, SclPosition positionReference= SclPosition.After, SclElementMng elementMng= null, SclElement referenceNoTyped= null)
        {
            RptEnabled RptEnabled = null;
            // The parent's manager takes precedence, so elementMng matters only when parent is
            // null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);

                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_max, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);

                            RptEnabled = new RptEnabled(sclMng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                            if (RptEnabled != null)
                            {
                                if (rptEnableds != null)
                                {
                                    if (reference != null)
                                    {
                                        int index = rptEnableds.IndexOf(reference);
                                        if (index != -1)
                                        {
                                            if (positionReference == SclPosition.After)
                                                index++;
                                            rptEnableds.Insert(index, RptEnabled);
                                        }
                                    }
                                    else if (positionReference== SclPosition.After)
                                        rptEnableds.Add(RptEnabled);
                                    else if (positionReference== SclPosition.Before)
                                        rptEnableds.Insert(0, RptEnabled);
                                }

                                // Children are read from the same node; in Duplicate that node is
                                // the cloned XML, so the copy gets its own Text, Private and
                                // ClientLN objects.
                                RptEnabled.Texts= Text.LoadAndCreateList(node, RptEnabled);
                                RptEnabled.Privates= Private.LoadAndCreateList(node, RptEnabled);
                                RptEnabled.ClientLNs= ClientLN.LoadAndCreateList(node, RptEnabled);
                            }
                        }
                    }
                }
            }

            return RptEnabled;
        }

        /// <summary>
        /// Returns null only when parentElement is null; otherwise the list passed to
        /// DeclareElement is the one filled and returned, and it is empty when no RptEnabled
        /// children exist.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> rptEnableds = null;

            if (parentElement != null)
            {
                // Elements matches only direct children with this namespace and local name, not
                // deeper descendants.
                IEnumerable<XElement> xelements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_RptEnabled);
                rptEnableds = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_RptEnabled, rptEnableds, false, true);

                foreach (XElement node in xelements)
                {
                    CreateAndAddToList(parentItem, node, rptEnableds);
                }
            }

            return rptEnableds;
        }

    }
}
