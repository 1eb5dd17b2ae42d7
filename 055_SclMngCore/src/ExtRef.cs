/*
 * Wraps one SCL ExtRef XML element as an SclElement whose attributes are read and written as
 * strings through GetAttribute and SetAttribute. Creation follows the same path as DataSet.
 * CreateAndAddToList defines every attribute, constructs the object, which registers itself with
 * its parent, and places it in the caller's list relative to a reference. LoadAndCreateList
 * declares a list under the ExtRef element name on the parent before filling it from XML, and
 * Duplicate later finds that list by name to place a deep copy. Unlike DataSet, no child lists are
 * loaded, and GetDORef is built from the element's own attributes rather than from its ancestors.
 */
using System.Collections.Generic;
using System.Text;
using System.Xml.Linq;
using System;
namespace SclMng.Core
{
    public class ExtRef : SclElement
    {

        public override void OnCreated(
            SclElementMng sclMng,
            SclElement parent = null,
            XElement xelement = null)
        {
            
        }
        /// <summary>
        /// Builds the reference right to left by inserting at index 0: doName, a dot, lnInst,
        /// lnClass, prefix, a slash, ldInst and finally iedName. For example, iedName IED1, ldInst
        /// LD0, prefix P, lnClass XCBR, lnInst 1 and doName Pos give IED1LD0/PXCBR1.Pos. daName is
        /// not part of the result, and a getter that returns null adds nothing, since StringBuilder
        /// treats a null string as empty in both its constructor and Insert.
        /// </summary>
        public string GetDORef()
        {
            StringBuilder doRef = new StringBuilder(SclAdoName);
            doRef.Insert(0, ".");
            doRef.Insert(0, SclAlnInst);
            doRef.Insert(0, SclAlnClass);
            doRef.Insert(0, SclAprefix);
            doRef.Insert(0, "/");
            doRef.Insert(0, SclAldInst);
            doRef.Insert(0, SclAiedName);
            return doRef.ToString();
        }
        /// <summary>
        /// XElement.Value concatenates the text of all descendant text nodes, so text inside child
        /// elements is included.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }
        /// <summary>
        /// Delegates to SclOperation.EChange with the element and the change-set value and number
        /// taken from the base class.
        /// </summary>
        public void SetValue(string value)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), value);
        }
        /// <summary>
        /// Each property maps to exactly one attribute through its SclDef name constant. Every
        /// attribute exposed here also gets a definition in CreateAndAddToList, in the same order
        /// as these properties.
        /// </summary>
        public string SclAdaName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_daName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_daName, value);
            }
        }
        public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_desc, value);
            }
        }
        /// <summary>
        /// doName forms the last segment of GetDORef, after the dot.
        /// </summary>
        public string SclAdoName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_doName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_doName, value);
            }
        }
        /// <summary>
        /// iedName starts the GetDORef result, directly followed by ldInst with no separator.
        /// </summary>
        public string SclAiedName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_iedName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_iedName, value);
            }
        }
        public string SclAintAddr
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_intAddr);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_intAddr, value);
            }
        }
        /// <summary>
        /// ldInst sits between iedName and the slash in GetDORef.
        /// </summary>
        public string SclAldInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ldInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ldInst, value);
            }
        }
        /// <summary>
        /// lnClass sits between prefix and lnInst in GetDORef, with no separators around it.
        /// </summary>
        public string SclAlnClass
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnClass);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnClass, value);
            }
        }
        public string SclAlnInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_lnInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_lnInst, value);
            }
        }
        /// <summary>
        /// pDA, pDO, pLN and pServT are plain attribute accessors, and GetDORef uses none of them.
        /// </summary>
        public string SclApDA
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_pDA);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_pDA, value);
            }
        }
        public string SclApDO
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_pDO);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_pDO, value);
            }
        }
        public string SclApLN
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_pLN);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_pLN, value);
            }
        }
        /// <summary>
        /// prefix follows the slash in GetDORef; an empty prefix makes lnClass come directly after
        /// the slash.
        /// </summary>
        public string SclAprefix
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_prefix);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_prefix, value);
            }
        }
        public string SclApServT
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_pServT);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_pServT, value);
            }
        }
        public string SclAserviceType
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_serviceType);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_serviceType, value);
            }
        }
        /// <summary>
        /// The src attributes are likewise plain accessors; nothing in this class combines them
        /// into a reference.
        /// </summary>
        public string SclAsrcCBName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_srcCBName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_srcCBName, value);
            }
        }
        public string SclAsrcLDInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_srcLDInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_srcLDInst, value);
            }
        }
        public string SclAsrcLNClass
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_srcLNClass);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_srcLNClass, value);
            }
        }
        public string SclAsrcLNInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_srcLNInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_srcLNInst, value);
            }
        }
        public string SclAsrcPrefix
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_srcPrefix);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_srcPrefix, value);
            }
        }
        /// <summary>
        /// Returns null when the parent is not an Inputs, since the as cast yields null for any
        /// other type.
        /// </summary>
        public Inputs GetInputs()
        {
            return GetParent() as Inputs;
        }

        /// <summary>
        /// Deep-copies the XML subtree and wraps it in a new ExtRef. sclElement chooses the
        /// list that receives it and its parent.
        /// </summary>
        public ExtRef Duplicate(
            SclElement sclElement = null,
            ExtRef reference = null,
            SclPosition positionReference = SclPosition.After)
        {
            // Returns null when there is no parent, when that parent has not declared an ExtRef
            // list, or when CreateAndAddToList returns null.
            ExtRef result = null;
            SclElement sclParent = (sclElement == null) ? GetParent() : sclElement;
            if (sclParent != null)
            {
                List<SclElement> list = sclParent.GetList(SclDef.SCL_E_ExtRef);
                if (list != null)
                {
                    // The copy constructor clones the subtree, so edits to the duplicate's
                    // attributes leave the original's XML untouched.
                    XElement xElt = new XElement(GetXElement());
                    if (xElt != null)
                    {
                        // The new element is attached to the list's owner.
                        result = CreateAndAddToList(sclParent, xElt, list, true, reference, positionReference, null, null);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Hands reference, or referenceNoTyped when reference is null, to the base as the
        /// positioning element. It then registers the object with its parent through AddChild and
        /// runs OnCreated, which is empty here.
        /// </summary>
        public ExtRef(
            SclElementMng sclMng,
            SclElement parent,
            XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false,
            ExtRef reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(
                  sclMng,
                  parent,
                  xelement,
                  sclAttributeDefinition,
                  createXElement,
                  ((reference != null) ? reference : referenceNoTyped),
                  positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }

            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Uses the parent's manager, falling back to elementMng only when parent is null; with
        /// neither, the result is null. All attribute definitions are built before the constructor
        /// runs. A failed definition therefore returns null before any ExtRef is constructed or
        /// registered with a parent.
        /// </summary>
        public static ExtRef CreateAndAddToList(
            SclElement parent,
            XElement node,
            List<SclElement> extRefs = null,
            bool createXElement = false,
            ExtRef reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null,
            SclElement referenceNoTyped = null)
        {
            ExtRef result = null;
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclDefinition = null;
                List<SclAttributeDefinition> SclAttributes = new List<SclAttributeDefinition>();
                
                if (SclAttributes != null)
                {
                    // All 19 attributes are declared with the flag true. Each block follows the
                    // same pattern: add the definition, or abort the whole method with null.
                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_daName, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_doName, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_iedName, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_intAddr, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ldInst, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnClass, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_lnInst, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_pDA, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_pDO, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_pLN, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_prefix, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_pServT, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_serviceType, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_srcCBName, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_srcLDInst, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_srcLNClass, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_srcLNInst, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }

                    sclDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_srcPrefix, true);
                    if (sclDefinition != null)
                    {
                        SclAttributes.Add(sclDefinition);
                    }
                    else
                    {
                        return null;
                    }
                    
                    // The constructor has already called AddChild on the parent when list
                    // placement runs. An object whose reference is missing from extRefs is
                    // therefore attached to the parent yet absent from the list.
                    result = new ExtRef(sclMng, parent, node, SclAttributes, createXElement, reference, positionReference, referenceNoTyped);
                    if (result != null)
                    {
                        if (extRefs != null)
                        {
                            if (reference != null)
                            {
                                // For extRefs [A, B, C] with reference B, IndexOf gives 1. After
                                // bumps it to 2 and yields [A, B, X, C], while Before keeps 1 and
                                // yields [A, X, B, C].
                                int index = extRefs.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After) index++;
                                    extRefs.Insert(index, result);
                                }
                            }
                            else
                            {
                                // Without a reference, After appends and Before inserts at the
                                // front; any other position leaves extRefs unchanged.
                                if (positionReference == SclPosition.After)
                                    extRefs.Add(result);
                                else
                                {
                                    if (positionReference == SclPosition.Before)
                                        extRefs.Insert(0, result);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns null for a null parentElement. Otherwise the list, possibly empty, is declared
        /// on parentItem under the ExtRef element name before it is filled, which lets Duplicate
        /// find it with GetList.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(
                            XElement parentElement,
                            SclElement parentItem)
        {
            List<SclElement> lResult = null;
            if (parentElement != null)
            {
                // Only direct children with the namespace-qualified ExtRef name match; ExtRef
                // elements nested deeper are not visited.
                IEnumerable<XElement> lExtRef = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ExtRef);
                
                lResult = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_ExtRef, lResult);
                
                foreach (XElement lElt in lExtRef)
                {
                    // createXElement keeps its default of false because each element already
                    // exists in the document.
                    ExtRef.CreateAndAddToList(parentItem, lElt, lResult);
                }
            }
            return lResult;
        }
    }
}
