/*
 * Wraps an SCL SamplesPerSec element that carries text content and registers no attributes, with
 * an SMVSettings parent expected. CreateAndAddToList constructs the wrapper, which attaches itself
 * to its parent, and then positions it in a caller-supplied list. LoadAndCreateList runs that
 * factory for every matching child node, and Duplicate runs it on a deep copy of this element's
 * XML.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SamplesPerSec : SclElement
    {

        /// <summary>
        /// Returns the element's whole text content, the same string that XElement.Value gives.
        /// </summary>
        public String GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Sends the new text through SclOperation.EChange along with the current change-set value
        /// and number.
        /// </summary>
        public void SetValue(String s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Null when the parent is not an SMVSettings, because of the as cast.
        /// </summary>
        public SMVSettings GetSMVSettings()
        {
            return GetParent() as SMVSettings;
        }


        /// <summary>
        /// Returns null when there is no parent or the parent has no list under the SamplesPerSec
        /// element name. Otherwise it builds the copy from a deep XElement copy and places it
        /// according to reference and positionReference.
        /// </summary>
        public SamplesPerSec Duplicate(SclElement sclElement = null, SamplesPerSec reference = null, SclPosition positionReference = SclPosition.After)
        {
            SamplesPerSec retValue = null;
            // The given element chooses the target list, and the copy is created under it.
            SclElement parent = sclElement==null?GetParent():sclElement;
            if (parent == null)
                return retValue;
            List<SclElement> sclElements = parent.GetList(SclDef.SCL_E_SamplesPerSec);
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
        /// Uses reference as the base anchor when it is given, otherwise referenceNoTyped, then
        /// joins the parent through AddChild before OnCreated runs.
        /// </summary>
        public SamplesPerSec(SclElementMng sclMng
            , SclElement parent
            , XElement xelement
            , List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , SamplesPerSec reference = null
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
        /// The attribute definition list stays empty because this element registers no attributes.
        /// Without a manager from either parent or elementMng, the method returns null.
        /// </summary>
        public static SamplesPerSec CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node
            , List<SclElement> samplesPerSecs = null
            , bool createXElement = false
            , SamplesPerSec reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            SamplesPerSec newElement = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return newElement;
            List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();
            if (sclAttributeDefinition == null)
                return newElement;
            newElement = new SamplesPerSec(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);
            if (newElement != null)
            {
                if (samplesPerSecs != null)
                {
                    // A reference found at index i puts the new element at i + 1 for After and at
                    // i for Before. A reference missing from the list leaves the list untouched,
                    // while the element is still returned.
                    if (reference != null)
                    {
                        int refIndex = samplesPerSecs.IndexOf(reference);
                        if (refIndex != -1)
                        {
                            if (positionReference == SclPosition.After)
                                refIndex++;
                            samplesPerSecs.Insert(refIndex, newElement);
                        }
                    }
                    else
                    {
                        if (positionReference == SclElement.SclPosition.After)
                            samplesPerSecs.Add(newElement);
                        else if (positionReference == SclElement.SclPosition.Before)
                            samplesPerSecs.Insert(0, newElement);
                    }
                }
            }
            return newElement;
        }

        /// <summary>
        /// Yields null for a null node, else a list with one wrapper per direct SamplesPerSec child
        /// in document order. The list is declared on parentItem before filling, so the declared
        /// instance ends up holding the entries.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> newElements = null;
            if (parentElement == null)
                return newElements ;
            IEnumerable<XElement> xNodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SamplesPerSec);

            newElements = new List<SclElement>();
            parentItem.DeclareElement(SclDef.SCL_E_SamplesPerSec, newElements, false, false);
            
            foreach (XElement xNode in xNodes)
            {
                SamplesPerSec.CreateAndAddToList(parentItem, xNode, newElements);
            }
            return newElements;
        }
    }
}
