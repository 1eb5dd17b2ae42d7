/*
 * Wraps an SCL SmpRate element that carries text content and no registered attributes, normally
 * under an SMVSettings parent. CreateAndAddToList constructs the wrapper, which attaches itself to
 * its parent, and then places it in the caller's list. LoadAndCreateList runs that factory for
 * each matching child node, and Duplicate does the same for a deep copy of this element's XML.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SmpRate : SclElement
    {

        /// <summary>
        /// Reads the element's text content through XElement.Value, which includes text from nested
        /// elements.
        /// </summary>
        public String GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Passes the new text and the current change-set value and number to SclOperation.EChange.
        /// </summary>
        public void SetValue(String s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Null whenever the parent is not an SMVSettings, because the as cast fails.
        /// </summary>
        public SMVSettings GetSMVSettings()
        {
            return GetParent() as SMVSettings;
        }


        /// <summary>
        /// Gives null if there is no parent or the parent has no list under the SmpRate name.
        /// Otherwise it builds a wrapper over a deep XElement copy and positions it by reference
        /// and positionReference.
        /// </summary>
        public SmpRate Duplicate(SclElement sclElement = null, SmpRate reference = null, SclPosition positionReference = SclPosition.After)
        {
            SmpRate retValue = null;
            // The copy is attached to the supplied element, else to this element's own parent.
            SclElement parent = sclElement==null?GetParent():sclElement;
            if (parent == null)
                return retValue;
            List<SclElement> sclElements = parent.GetList(SclDef.SCL_E_SmpRate);
            if (sclElements == null)
                return retValue;
            XElement node = new XElement(GetXElement());
            if (node != null)
            {
                retValue = CreateAndAddToList(parent, node, sclElements, true, reference, positionReference);
            }
            return retValue;
        }


        /// <summary>
        /// Gives the base reference as its anchor when non-null, else referenceNoTyped, then calls
        /// AddChild on the parent and finally OnCreated.
        /// </summary>
        public SmpRate(SclElementMng sclMng
            , SclElement parent
            , XElement xelement
            , List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , SmpRate reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElement referenceNoTyped = null) :
               base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, ((reference != null) ? reference : referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// The attribute definition list is left empty since no attributes are registered. The
        /// method returns null when neither parent nor elementMng provides a manager.
        /// </summary>
        public static SmpRate CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node
            , List<SclElement> smpRates = null
            , bool createXElement = false
            , SmpRate reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            SmpRate newElement = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return newElement;
            List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();
            if (sclAttributeDefinition == null)
                return newElement;
            newElement = new SmpRate(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);
            if (newElement != null)
            {
                if (smpRates != null)
                {
                    // The element goes right after a found reference for After and right before it
                    // for Before. A reference not in the list means no insertion, although the new
                    // element is still returned.
                    if (reference != null)
                    {
                        int refIndex = smpRates.IndexOf(reference);
                        if (refIndex != -1)
                        {
                            if (positionReference == SclPosition.After)
                                refIndex++;
                            smpRates.Insert(refIndex, newElement);
                        }
                    }
                    else
                    {
                        if (positionReference == SclElement.SclPosition.After)
                            smpRates.Add(newElement);
                        else if (positionReference == SclElement.SclPosition.Before)
                            smpRates.Insert(0, newElement);
                    }
                }
            }
            return newElement;
        }

        /// <summary>
        /// Null for a null node; otherwise a declared list filled in document order with one
        /// wrapper per direct SmpRate child, declared before the loop so the declared instance
        /// holds them.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> newElements = null;
            if (parentElement == null)
                return newElements ;
            IEnumerable<XElement> xNodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SmpRate);

            newElements = new List<SclElement>();
            parentItem.DeclareElement(SclDef.SCL_E_SmpRate, newElements, false, false);
            
            foreach (XElement xNode in xNodes)
            {
                SmpRate.CreateAndAddToList(parentItem, xNode, newElements);
            }
            return newElements;
        }
    }
}
