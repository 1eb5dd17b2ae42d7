/*
 * Wraps a GetDataSetValue element under a Services parent; no attributes are declared for it, so
 * only its text is exposed. Wrappers are built only in CreateAndAddToList, called by
 * LoadAndCreateList for each direct GetDataSetValue child of a parent XML element and by Duplicate
 * with a deep copy of this element's XML. The constructor registers each wrapper with its parent,
 * and CreateAndAddToList then orders it in the owner's GetDataSetValue list.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GetDataSetValue : SclElement
    {
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Writes through SclOperation.EChange with the current change-set value and number rather
        /// than through Element.Value.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// Returns null if the parent is not a Services or there is no parent.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        public GetDataSetValue Duplicate(SclElement sclElement=null, GetDataSetValue reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GetDataSetValue GetDataSetValueNew = null;

            // The copy goes to sclElement's list or, when sclElement is null, to the parent's
            // list. A null owner or list returns null.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                List<SclElement> GetDataSetValues = sclElementForChilds.GetList(SclDef.SCL_E_GetDataSetValue);

                if (GetDataSetValues != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        GetDataSetValueNew = CreateAndAddToList(sclElementForChilds, nodeCopy, GetDataSetValues, true, reference, positionReference);
                    }
                }
            }

            return GetDataSetValueNew;
        }

        /// <summary>
        /// A typed reference overrides referenceNoTyped for the base constructor; AddChild runs
        /// only for a non-null parent.
        /// </summary>
        public GetDataSetValue(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GetDataSetValue reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GetDataSetValue CreateAndAddToList(SclElement parent, XElement node, List<SclElement> getDataSetValues = null, bool createXElement = false, GetDataSetValue reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GetDataSetValue getDataSetValueNew = null;

            // The parent's manager is preferred over elementMng; null from both means no wrapper.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // With no attribute definitions, the only condition on construction is a non-null
                // manager.
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    getDataSetValueNew = new GetDataSetValue(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                    if ((getDataSetValueNew != null) && (getDataSetValues != null))
                    {
                        // For reference R at index 1 in [A, R], After inserts at 2 and gives [A,
                        // R, new]; Before inserts at 1 and gives [A, new, R]. A reference that is
                        // not found leaves the list as it was.
                        if (reference != null)
                        {
                            int index = getDataSetValues.IndexOf(reference);

                            if (index != -1)
                            {
                                if (positionReference == SclElement.SclPosition.After)
                                {
                                    index++;
                                }

                                getDataSetValues.Insert(index, getDataSetValueNew);
                            }
                        }
                        else
                        {
                            // Without a typed reference, After appends and Before inserts at
                            // position 0.
                            if (positionReference == SclElement.SclPosition.After)
                            {
                                getDataSetValues.Add(getDataSetValueNew);
                            }
                            else if (positionReference == SclElement.SclPosition.Before)
                            {
                                getDataSetValues.Insert(0, getDataSetValueNew);
                            }
                        }
                    }
                }
            }

            return getDataSetValueNew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> getDataSetValues = null;

            if (parentElement != null)
            {
                var xElements = from getDataSetValue in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GetDataSetValue) select getDataSetValue;

                getDataSetValues = new List<SclElement>();

                // The list is declared before the loop so the wrappers fill the registered object.
                // parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_GetDataSetValue, getDataSetValues, false, true);

                foreach (var getDataSetValue in xElements)
                {
                    CreateAndAddToList(parentItem, getDataSetValue, getDataSetValues);
                }
            }

            // Null when parentElement was null; otherwise the list in document order, possibly
            // empty.
            return getDataSetValues;
        }


    }
}
