/*
 * Wraps a GOOSE element whose parent is expected to be a Services element, and exposes its text
 * and four attributes as strings. LoadAndCreateList builds one wrapper per direct GOOSE child of a
 * parent XML element, and Duplicate deep-copies this element's XML. Both hand the node to
 * CreateAndAddToList, which builds the attribute definitions, constructs the wrapper and orders it
 * in the owner's declared GOOSE list. The constructor itself registers the wrapper with its parent
 * through AddChild, so list placement is a separate, later step.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GOOSE : SclElement
    {
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Text changes go through SclOperation.EChange with the current change-set value and
        /// number rather than through a direct write to Element.Value.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// The four attribute properties map one-to-one to SclDef constants and pass strings
        /// straight to GetAttribute and SetAttribute.
        /// </summary>
        public string SclAfixedOffs
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_fixedOffs));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_fixedOffs, value);
            }
        }

        public string SclAgoose
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_goose));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_goose, value);
            }
        }

        public string SclAmax
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_max));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_max, value);
            }
        }

        public string SclArGOOSE
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_rGOOSE));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_rGOOSE, value);
            }
        }

        /// <summary>
        /// Returns null when the parent is missing or is not a Services instance.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        public GOOSE Duplicate(SclElement sclElement=null, GOOSE reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GOOSE GOOSENew = null;

            // Without sclElement, the copy goes into the parent's GOOSE list; if that owner or its
            // list is null, Duplicate returns null.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                List<SclElement> GOOSEs = sclElementForChilds.GetList(SclDef.SCL_E_GOOSE);

                if (GOOSEs != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        // The XML parent is the owner of the list that gets the copy.
                        GOOSENew = CreateAndAddToList(sclElementForChilds, nodeCopy, GOOSEs, true, reference, positionReference);
                    }
                }
            }

            return GOOSENew;
        }

        /// <summary>
        /// When both references are passed, the typed one goes to the base constructor and
        /// referenceNoTyped is dropped.
        /// </summary>
        public GOOSE(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GOOSE reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            // Runs only after AddChild, as the final step.
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GOOSE CreateAndAddToList(SclElement parent, XElement node, List<SclElement> gOOSEs = null, bool createXElement = false, GOOSE reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GOOSE gOOSENew = null;

            // Without a parent, the manager must come from elementMng; if it is null, the method
            // returns null without building anything.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    // Definitions for fixedOffs, goose, max and rGOOSE are created in that order
                    // with the flag true; a null from any Create skips construction entirely.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_fixedOffs, true);
                    if (attr != null)
                    {
                        attrsList.Add(attr);

                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_goose, true);
                        if (attr != null)
                        {
                            attrsList.Add(attr);

                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);
                            if (attr != null)
                            {
                                attrsList.Add(attr);

                                attr = SclAttributeDefinition.Create(SclDef.SCL_A_rGOOSE, true);
                                if (attr != null)
                                {
                                    attrsList.Add(attr);

                                    gOOSENew = new GOOSE(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                                    if ((gOOSENew != null) && (gOOSEs != null))
                                    {
                                        // The reference's index i becomes i + 1 for After and
                                        // stays i for Before, so with reference R at 0 in [R, X],
                                        // After gives [R, new, X]. If IndexOf returns -1, the
                                        // wrapper is still returned but is left out of the list.
                                        if (reference != null)
                                        {
                                            int index = gOOSEs.IndexOf(reference);

                                            if (index != -1)
                                            {
                                                if (positionReference == SclElement.SclPosition.After)
                                                {
                                                    index++;
                                                }

                                                gOOSEs.Insert(index, gOOSENew);
                                            }
                                        }
                                        else
                                        {
                                            // With no typed reference, After appends and Before
                                            // prepends, whatever referenceNoTyped holds.
                                            if (positionReference == SclElement.SclPosition.After)
                                            {
                                                gOOSEs.Add(gOOSENew);
                                            }
                                            else if (positionReference == SclElement.SclPosition.Before)
                                            {
                                                gOOSEs.Insert(0, gOOSENew);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return gOOSENew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> gOOSEs = null;

            if (parentElement != null)
            {
                // Only direct children named ns_scl plus the GOOSE name are read, in document
                // order.
                var xElements = from gOOSE in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GOOSE) select gOOSE;

                gOOSEs = new List<SclElement>();

                // The empty list is declared on parentItem before it is filled, so that same
                // object receives every wrapper. This call passes false then true, and parentItem
                // must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_GOOSE, gOOSEs, false, true);

                foreach (var gOOSE in xElements)
                {
                    // Loaded nodes already belong to parentElement, so createXElement keeps its
                    // false default and each wrapper is appended.
                    CreateAndAddToList(parentItem, gOOSE, gOOSEs);
                }
            }

            // Null only when parentElement was null; otherwise a list, possibly empty.
            return gOOSEs;
        }


    }
}
