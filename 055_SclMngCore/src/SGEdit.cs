/*
 * Builds SGEdit objects from the direct SGEdit children of an XML element and keeps them in an
 * ordered list registered on the parent item. LoadAndCreateList declares that list and passes each
 * node to CreateAndAddToList, which defines the resvTms attribute, constructs the object and
 * inserts it by position. Unlike the other element kinds here, no child lists are loaded after
 * insertion.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SGEdit
    {

        // Constructor

        public SGEdit(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition= null, bool createXElement= false, SGEdit reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The typed reference, or else referenceNoTyped, has gone to the base constructor as
            // the anchor; parent registration precedes OnCreated.
            if (parent != null)
                GetParent().AddChild(this, 0);
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Returns null when no manager comes from parent or elementMng, or when the resvTms
        /// definition cannot be created. Example: with list [A, B] and reference A, After inserts
        /// at 0 + 1 = 1, giving [A, new, B], and Before inserts at 0, giving [new, A, B]. If the
        /// reference is not in the list, the object is still built but not listed. Without a
        /// reference, After appends and Before inserts at the front.
        /// </summary>
        public static SGEdit CreateAndAddToList(SclElement parent, XElement node, List<SclElement> sGEdits= null, bool createXElement= false, SGEdit reference= null, SclPosition positionReference= SclPosition.After, SclElementMng elementMng= null, SclElement referenceNoTyped= null)
        {
            SGEdit SGEdit = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributeDefinitions = new List<SclAttributeDefinition>();
                if (sclAttributeDefinitions != null)
                {
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_resvTms, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributeDefinitions.Add(sclAttributeDefinition);

                        SGEdit = new SGEdit(sclMng, parent, node, sclAttributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                        if (SGEdit != null)
                        {
                            if (sGEdits != null)
                            {
                                if (reference != null)
                                {
                                    int index = sGEdits.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                            index++;
                                        sGEdits.Insert(index, SGEdit);
                                    }
                                }
                                else if (positionReference== SclPosition.After)
                                    sGEdits.Add(SGEdit);
                                else if (positionReference== SclPosition.Before)
                                    sGEdits.Insert(0, SGEdit);
                            }

                        }
                    }
                }
            }

            return SGEdit;
        }

        /// <summary>
        /// Returns null only for a null parentElement; otherwise it returns the declared list,
        /// which is empty when there are no SGEdit children.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> sGEdits = null;

            if (parentElement != null)
            {
                IEnumerable<XElement> xelements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SGEdit);
                sGEdits = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_SGEdit, sGEdits, false, true);

                foreach (XElement node in xelements)
                {
                    CreateAndAddToList(parentItem, node, sGEdits);
                }
            }

            return sGEdits;
        }

    }
}
