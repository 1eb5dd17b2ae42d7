/*
 * Builds SMV objects from the direct SMV children of an XML element and keeps them in an ordered
 * list registered on the parent item. LoadAndCreateList declares the list and passes each node to
 * CreateAndAddToList. That method defines the cbName, desc and ldInst attributes, constructs the
 * object and inserts it by position. It then loads the Text, Private and Address children from the
 * same node into the fields of the other part of the class.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SMV
    {

        // Constructor

        public SMV(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition= null, bool createXElement= false, SMV reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // Parent registration happens before OnCreated; the base call has already taken
            // reference, or referenceNoTyped when that is null, as its anchor.
            if (parent != null)
                GetParent().AddChild(this, 0);
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null without a manager from parent or elementMng, or when any of the three
        /// definitions cannot be created. With list [A, B, C] and reference C, After inserts at 2 +
        /// 1 = 3, which equals Count and so appends, while Before inserts at 2. An unlisted
        /// reference leaves the new SMV out of the list. Without a reference, After appends and
        /// Before inserts at the front.
        /// </summary>
        public static SMV CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sMVs= null, bool createXElement= false, SMV reference= null, SclPosition positionReference= SclPosition.After, SclElementMng elementMng= null, SclElement referenceNoTyped= null)
        {
            SMV SMV = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    // The definitions are created in the order cbName, desc, ldInst; a null at any
                    // step stops before construction.
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_cbName, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);

                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributeDefinitions.Add(sclAttributeDefinition);

                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributeDefinitions.Add(sclAttributeDefinition);

                                SMV = new SMV(sclMng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                if (SMV != null)
                                {
                                    if (sMVs != null)
                                    {
                                        if (reference != null)
                                        {
                                            int index = sMVs.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclPosition.After)
                                                    index++;
                                                sMVs.Insert(index, SMV);
                                            }
                                        }
                                        else if (positionReference== SclPosition.After)
                                            sMVs.Add(SMV);
                                        else if (positionReference== SclPosition.Before)
                                            sMVs.Insert(0, SMV);
                                    }

                                    // Children come from the same node; when called from Duplicate
                                    // that node is the deep copy, so no child objects are shared
                                    // with the source.
                                    SMV.Texts= Text.LoadAndCreateList(node, SMV);
                                    SMV.Privates= Private.LoadAndCreateList(node, SMV);
                                    SMV.Addresss= Address.LoadAndCreateList(node, SMV);
                                }
                            }
                        }
                    }
                }
            }

            return SMV;
        }

        /// <summary>
        /// Returns null only for a null parentElement; otherwise it returns the declared list,
        /// empty when no SMV children exist.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sMVs = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SMV);
                sMVs = new List<SclElement>();
                // The last argument is false here, where the RptEnabled, SGEdit and ServerAt
                // loaders in this document pass true.
                parentItem.DeclareElement(SclDef.SCL_E_SMV, sMVs, false, false);

                foreach (XElement node in xelements)
                {
                    CreateAndAddToList(parentItem, node, sMVs);
                }
            }

            return sMVs;
        }

    }
}
