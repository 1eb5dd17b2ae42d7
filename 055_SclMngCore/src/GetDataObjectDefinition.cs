/*
 * Wraps a GetDataObjectDefinition element under a Services parent; it declares no attributes and
 * exposes only its text. LoadAndCreateList builds a wrapper for each direct child of that name
 * under a parent XML element, and Duplicate copies this element's XML deeply. Both go through
 * CreateAndAddToList, which constructs the wrapper, with the constructor calling AddChild on a
 * non-null parent, and then places it in the owner's GetDataObjectDefinition list by reference and
 * position.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GetDataObjectDefinition : SclElement
    {
        /// <summary>
        /// Returns the text of the element together with all of its descendants.
        /// </summary>
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Changes go through SclOperation.EChange with the current change-set value and number.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// Yields null unless the parent is a Services.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        /// <summary>
        /// Duplicates into the list of sclElement, or of the parent. The copy's XML parent is
        /// the list's owner.
        /// </summary>
        public GetDataObjectDefinition Duplicate(SclElement sclElement=null, GetDataObjectDefinition reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GetDataObjectDefinition GetDataObjectDefinitionNew = null;

            // With no sclElement, the parent is the owner. If the owner is null or GetList returns
            // null, the result is null.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                List<SclElement> GetDataObjectDefinitions = sclElementForChilds.GetList(SclDef.SCL_E_GetDataObjectDefinition);

                if (GetDataObjectDefinitions != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        GetDataObjectDefinitionNew = CreateAndAddToList(sclElementForChilds, nodeCopy, GetDataObjectDefinitions, true, reference, positionReference);
                    }
                }
            }

            return GetDataObjectDefinitionNew;
        }

        /// <summary>
        /// The base constructor gets reference when it is set, otherwise referenceNoTyped; the
        /// wrapper then joins a non-null parent's children.
        /// </summary>
        public GetDataObjectDefinition(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GetDataObjectDefinition reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GetDataObjectDefinition CreateAndAddToList(SclElement parent, XElement node, List<SclElement> getDataObjectDefinitions = null, bool createXElement = false, GetDataObjectDefinition reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GetDataObjectDefinition getDataObjectDefinitionNew = null;

            // A missing parent means the manager must come from elementMng; without one, nothing
            // is created.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // No attribute definitions are added, so after the manager check the constructor
                // is called unconditionally.
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    getDataObjectDefinitionNew = new GetDataObjectDefinition(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                    if ((getDataObjectDefinitionNew != null) && (getDataObjectDefinitions != null))
                    {
                        // Reference at index 0 in [R, X]: After inserts at 1 and gives [R, new,
                        // X], Before inserts at 0 and gives [new, R, X]. If IndexOf returns -1,
                        // the wrapper is returned but not listed.
                        if (reference != null)
                        {
                            int index = getDataObjectDefinitions.IndexOf(reference);

                            if (index != -1)
                            {
                                if (positionReference == SclElement.SclPosition.After)
                                {
                                    index++;
                                }

                                getDataObjectDefinitions.Insert(index, getDataObjectDefinitionNew);
                            }
                        }
                        else
                        {
                            // Placement here ignores referenceNoTyped: After appends, Before
                            // prepends, and any other position adds nothing.
                            if (positionReference == SclElement.SclPosition.After)
                            {
                                getDataObjectDefinitions.Add(getDataObjectDefinitionNew);
                            }
                            else if (positionReference == SclElement.SclPosition.Before)
                            {
                                getDataObjectDefinitions.Insert(0, getDataObjectDefinitionNew);
                            }
                        }
                    }
                }
            }

            return getDataObjectDefinitionNew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> getDataObjectDefinitions = null;

            if (parentElement != null)
            {
                // Only direct children with the namespaced name match. The query is lazy and is
                // evaluated in the foreach.
                var xElements = from getDataObjectDefinition in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GetDataObjectDefinition) select getDataObjectDefinition;

                getDataObjectDefinitions = new List<SclElement>();

                // Declared before filling, so the registered list receives the wrappers.
                // parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_GetDataObjectDefinition, getDataObjectDefinitions, false, true);

                foreach (var getDataObjectDefinition in xElements)
                {
                    // Each node is appended in document order without creating new XML, since it
                    // already sits in parentElement.
                    CreateAndAddToList(parentItem, getDataObjectDefinition, getDataObjectDefinitions);
                }
            }

            return getDataObjectDefinitions;
        }


    }
}
