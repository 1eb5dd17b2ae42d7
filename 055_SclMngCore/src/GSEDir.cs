/*
 * Wraps a GSEDir element under a Services parent; the element carries no attributes of its own
 * here, only its text content. LoadAndCreateList turns each direct GSEDir child of a parent XML
 * element into a wrapper through CreateAndAddToList. Duplicate sends a deep copy of this element's
 * XML down the same path, where the wrapper is constructed, registered with its parent and ordered
 * in the owner's GSEDir list.
 */
using SclMng.Core;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class GSEDir : SclElement
    {
        public string GetValue() { return GetXElement().Value; }
        /// <summary>
        /// Routes the new text through SclOperation.EChange with the change-set value and number.
        /// </summary>
        public void SetValue(string s) { SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); }

        /// <summary>
        /// The as cast gives null when the parent is not a Services.
        /// </summary>
        public Services GetServices()
        {
            return (GetParent() as Services);
        }

        /// <summary>
        /// Duplicates into the list of sclElement, or of this element's parent when sclElement is
        /// null. The copy is attached under the list's owner.
        /// </summary>
        public GSEDir Duplicate(SclElement sclElement=null, GSEDir reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            GSEDir GSEDirNew = null;

            SclElement sclElementForChilds = (sclElement == null) ? GetParent() : sclElement;

            if (sclElementForChilds != null)
            {
                // If GetList finds no GSEDir list on the owner, nothing is copied and null is
                // returned.
                List<SclElement> GSEDirs = sclElementForChilds.GetList(SclDef.SCL_E_GSEDir);

                if (GSEDirs != null)
                {
                    // If the XML datas must be duplicated, the XML attributes needs a new object container
                    XElement nodeCopy = new XElement(GetXElement());

                    if (nodeCopy != null)
                    {
                        GSEDirNew = CreateAndAddToList(sclElementForChilds, nodeCopy, GSEDirs, true, reference, positionReference);
                    }
                }
            }

            return GSEDirNew;
        }

        /// <summary>
        /// The base constructor gets the typed reference first and referenceNoTyped only as a
        /// fallback; AddChild then links the wrapper to a non-null parent.
        /// </summary>
        public GSEDir(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GSEDir reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped =  null) :base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {            
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            
            OnCreated(sclMng, parent, xelement); /* Call OnCreated method if implemented partially in partial Function.cs file */
        }

        public static GSEDir CreateAndAddToList(SclElement parent, XElement node, List<SclElement> gSEDirs = null, bool createXElement = false, GSEDir reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GSEDir gSEDirNew = null;

            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // The attribute definition list stays empty, so once a manager is found,
                // construction is not gated on any definition.
                List<SclAttributeDefinition> attrsList = new List<SclAttributeDefinition>();

                if (attrsList != null)
                {

                
                    gSEDirNew = new GSEDir(sclMng, parent, node, attrsList, createXElement, reference, positionReference, referenceNoTyped);

                    if ((gSEDirNew != null) && (gSEDirs != null))
                    {
                        // With reference R at index 2, After inserts at 3 and Before inserts at 2.
                        // If the reference is absent from the list, the wrapper is not inserted.
                        if (reference != null)
                        {
                            int index = gSEDirs.IndexOf(reference);

                            if (index != -1)
                            {
                                if (positionReference == SclElement.SclPosition.After)
                                {
                                    index++;
                                }

                                gSEDirs.Insert(index, gSEDirNew);
                            }
                        }
                        else
                        {
                            // With no typed reference, After appends and Before inserts at index
                            // 0.
                            if (positionReference == SclElement.SclPosition.After)
                            {
                                gSEDirs.Add(gSEDirNew);
                            }
                            else if (positionReference == SclElement.SclPosition.Before)
                            {
                                gSEDirs.Insert(0, gSEDirNew);
                            }
                        }
                    }
                }
            }

            return gSEDirNew;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        {
            List<SclElement> gSEDirs = null;

            if (parentElement != null)
            {
                var xElements = from gSEDir in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GSEDir) select gSEDir;

                gSEDirs = new List<SclElement>();

                // The list is declared before the loop, so the registered list is the one being
                // filled. parentItem must be non-null.
                parentItem.DeclareElement(SclDef.SCL_E_GSEDir, gSEDirs, false, true);

                foreach (var gSEDir in xElements)
                {
                    CreateAndAddToList(parentItem, gSEDir, gSEDirs);
                }
            }

            // Null when parentElement was null; otherwise a list, possibly empty, in document
            // order.
            return gSEDirs;
        }


    }
}
