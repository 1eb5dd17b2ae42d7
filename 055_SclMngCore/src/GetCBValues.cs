/*
 * Wraps a GetCBValues element under a Services parent; no attribute definitions are declared for
 * it, so it exposes only its text. CreateAndAddToList is the single construction path:
 * LoadAndCreateList feeds it each direct GetCBValues child of a parent XML element, and Duplicate
 * feeds it a deep copy of this element's XML. The constructor registers the wrapper with its
 * parent, and CreateAndAddToList then positions it in the owner's GetCBValues list.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GetCBValues : SclElement
    {
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Uses SclOperation.EChange with the current change-set value and number instead of
        /// setting Element.Value.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// Null when the parent is not a Services or is missing.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        public GetCBValues Duplicate(SclElement sclElement=null, GetCBValues reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GetCBValues GetCBValuesNew = null;

            // The owner defaults to this element's parent. A null owner or a null list from
            // GetList ends with a null result.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                List<SclElement> GetCBValuess = sclElementForChilds.GetList(SclDef.SCL_E_GetCBValues);

                if (GetCBValuess != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        GetCBValuesNew = CreateAndAddToList(sclElementForChilds, nodeCopy, GetCBValuess, true, reference, positionReference);
                    }
                }
            }

            return GetCBValuesNew;
        }

        /// <summary>
        /// The typed reference takes precedence; referenceNoTyped is used only when reference is
        /// null.
        /// </summary>
        public GetCBValues(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GetCBValues reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GetCBValues CreateAndAddToList(SclElement parent, XElement node, List<SclElement> getCBValuess = null, bool createXElement = false, GetCBValues reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GetCBValues getCBValuesNew = null;

            // The manager is taken from the parent first, then from elementMng; if both are null,
            // null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // The empty definition list means construction depends only on having a manager.
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    getCBValuesNew = new GetCBValues(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                    if ((getCBValuesNew != null) && (getCBValuess != null))
                    {
                        // The index of the reference is shifted by one for After: for reference at
                        // 1 in [A, R, C], After inserts at 2 and Before at 1. An index of -1 means
                        // no insertion.
                        if (reference != null)
                        {
                            int index = getCBValuess.IndexOf(reference);

                            if (index != -1)
                            {
                                if (positionReference == SclElement.SclPosition.After)
                                {
                                    index++;
                                }

                                getCBValuess.Insert(index, getCBValuesNew);
                            }
                        }
                        else
                        {
                            // With no typed reference, After appends and Before inserts at the
                            // front.
                            if (positionReference == SclElement.SclPosition.After)
                            {
                                getCBValuess.Add(getCBValuesNew);
                            }
                            else if (positionReference == SclElement.SclPosition.Before)
                            {
                                getCBValuess.Insert(0, getCBValuesNew);
                            }
                        }
                    }
                }
            }

            return getCBValuesNew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> getCBValuess = null;

            if (parentElement != null)
            {
                var xElements = from getCBValues in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GetCBValues) select getCBValues;

                getCBValuess = new List<SclElement>();

                // Declared first, so every wrapper added below lands in the registered list.
                // parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_GetCBValues, getCBValuess, false, true);

                foreach (var getCBValues in xElements)
                {
                    // Appended in document order, with createXElement left false because the node
                    // is already in parentElement.
                    CreateAndAddToList(parentItem, getCBValues, getCBValuess);
                }
            }

            return getCBValuess;
        }


    }
}
