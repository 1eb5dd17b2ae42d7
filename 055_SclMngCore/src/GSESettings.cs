/*
 * Wraps a GSESettings element under a Services parent and exposes its text and four attributes as
 * strings. LoadAndCreateList walks the direct GSESettings children of a parent XML element, and
 * Duplicate makes a deep copy of this element's XML. Both pass each node to CreateAndAddToList,
 * which needs a manager from the parent or from elementMng, builds four attribute definitions,
 * runs the constructor (which calls AddChild) and finally positions the wrapper in the owner's
 * GSESettings list.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GSESettings : SclElement
    {
        /// <summary>
        /// XElement.Value joins the text of this element and every descendant.
        /// </summary>
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// The write goes through SclOperation.EChange together with the current change-set value
        /// and number.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// appID, cbName, dataLabel and datSet each map to their SclDef constant; the getter and
        /// setter add no conversion or checks of their own.
        /// </summary>
        public string SclAappID
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_appID));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_appID, value);
            }
        }

        public string SclAcbName
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_cbName));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_cbName, value);
            }
        }

        public string SclAdataLabel
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_dataLabel));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_dataLabel, value);
            }
        }

        public string SclAdatSet
        {
            get
            {
                return (GetAttribute(SclDef.SCL_A_datSet));
            }
            set
            {
                SetAttribute(SclDef.SCL_A_datSet, value);
            }
        }

        /// <summary>
        /// Returns null when the parent is absent or is of another type.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        /// <summary>
        /// Copies this element into the GSESettings list of sclElement or of the parent. The XML
        /// parent is the list's owner.
        /// </summary>
        public GSESettings Duplicate(SclElement sclElement=null, GSESettings reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GSESettings GSESettingsNew = null;

            // With sclElement null, the copy lands beside this element under the same parent.
            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                // A missing list on the owner ends the call with a null result and no copy.
                List<SclElement> GSESettingss = sclElementForChilds.GetList(SclDef.SCL_E_GSESettings);

                if (GSESettingss != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        GSESettingsNew = CreateAndAddToList(sclElementForChilds, nodeCopy, GSESettingss, true, reference, positionReference);
                    }
                }
            }

            return GSESettingsNew;
        }

        /// <summary>
        /// referenceNoTyped reaches the base constructor only when reference is null.
        /// </summary>
        public GSESettings(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GSESettings reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GSESettings CreateAndAddToList(SclElement parent, XElement node, List<SclElement> gSESettingss = null, bool createXElement = false, GSESettings reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GSESettings gSESettingsNew = null;

            // A null parent with a null elementMng yields a null result and no wrapper.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                SclAttributeDefinition attr = null;
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    // The four definitions are created in the order appID, cbName, dataLabel,
                    // datSet, each with the flag true. If any Create returns null, the nesting
                    // stops before construction.
                    attr = SclAttributeDefinition.Create(SclDef.SCL_A_appID, true);
                    if (attr != null)
                    {
                        attrsList.Add(attr);

                        attr = SclAttributeDefinition.Create(SclDef.SCL_A_cbName, true);
                        if (attr != null)
                        {
                            attrsList.Add(attr);

                            attr = SclAttributeDefinition.Create(SclDef.SCL_A_dataLabel, true);
                            if (attr != null)
                            {
                                attrsList.Add(attr);

                                attr = SclAttributeDefinition.Create(SclDef.SCL_A_datSet, true);
                                if (attr != null)
                                {
                                    attrsList.Add(attr);

                                    gSESettingsNew = new GSESettings(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                                    if ((gSESettingsNew != null) && (gSESettingss != null))
                                    {
                                        // Example: for a list [A, B] with reference A at index 0,
                                        // After inserts at 1 and gives [A, new, B], while Before
                                        // inserts at 0 and gives [new, A, B]. A reference missing
                                        // from the list leaves it unchanged.
                                        if (reference != null)
                                        {
                                            int index = gSESettingss.IndexOf(reference);

                                            if (index != -1)
                                            {
                                                if (positionReference == SclElement.SclPosition.After)
                                                {
                                                    index++;
                                                }

                                                gSESettingss.Insert(index, gSESettingsNew);
                                            }
                                        }
                                        else
                                        {
                                            // referenceNoTyped plays no part in list placement:
                                            // with no typed reference, After appends and Before
                                            // inserts first.
                                            if (positionReference == SclElement.SclPosition.After)
                                            {
                                                gSESettingss.Add(gSESettingsNew);
                                            }
                                            else if (positionReference == SclElement.SclPosition.Before)
                                            {
                                                gSESettingss.Insert(0, gSESettingsNew);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return gSESettingsNew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> gSESettingss = null;

            if (parentElement != null)
            {
                // Nested GSESettings nodes below the direct children are not read.
                var xElements = from gSESettings in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GSESettings) select gSESettings;

                gSESettingss = new List<SclElement>();

                // Declared before filling so the registered object is the list being filled.
                // parentItem must not be null. The flags here are false and true.
                parentItem.DeclareElement(SclDef.SCL_E_GSESettings, gSESettingss, false, true);

                foreach (var gSESettings in xElements)
                {
                    // Each wrapper is appended in document order, and createXElement stays false
                    // since the node is already in the tree.
                    CreateAndAddToList(parentItem, gSESettings, gSESettingss);
                }
            }

            return gSESettingss;
        }


    }
}
