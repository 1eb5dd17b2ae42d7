/*
 * Wraps an SCL SecPerSamples element holding text only, with no registered attributes and an
 * SMVSettings parent expected. The static CreateAndAddToList builds the wrapper, which joins its
 * parent on construction, and then inserts it into the given list. LoadAndCreateList calls that
 * factory for each matching child node, and Duplicate calls it for a deep copy of this element's
 * XML.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SecPerSamples : SclElement
    {

        /// <summary>
        /// The result is the concatenated text of the element and its descendants, as
        /// XElement.Value returns it.
        /// </summary>
        public String GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Applies the new text through SclOperation.EChange, passing the current change-set value
        /// and number.
        /// </summary>
        public void SetValue(String s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Gives null whenever the parent is not an SMVSettings, because of the as cast.
        /// </summary>
        public SMVSettings GetSMVSettings()
        {
            return GetParent() as SMVSettings;
        }


        /// <summary>
        /// Yields null when no parent exists or when that parent has no list under the
        /// SecPerSamples name. Otherwise it creates a wrapper over a deep XElement copy, placed by
        /// reference and positionReference.
        /// </summary>
        public SecPerSamples Duplicate(SclElement sclElement = null, SecPerSamples reference = null, SclPosition positionReference = SclPosition.After)
        {
            SecPerSamples retValue = null;
            // The copy is attached to the owner of the supplied list.
            SclElement parent = sclElement==null?GetParent():sclElement;
            if (parent == null)
                return retValue;
            List<SclElement> sclElements = parent.GetList(SclDef.SCL_E_SecPerSamples);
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
        /// The base receives reference as its anchor when present, else referenceNoTyped; the new
        /// object then adds itself to the parent and OnCreated runs last.
        /// </summary>
        public SecPerSamples(SclElementMng sclMng
            , SclElement parent
            , XElement xelement
            , List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , SecPerSamples reference = null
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
        /// No attribute definitions are added, so the list handed to the constructor is empty. With
        /// neither a parent nor elementMng supplying a manager, nothing is created.
        /// </summary>
        public static SecPerSamples CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node
            , List<SclElement> secPerSampless = null
            , bool createXElement = false
            , SecPerSamples reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            SecPerSamples newElement = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return newElement;
            List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();
            if (sclAttributeDefinition == null)
                return newElement;
            newElement = new SecPerSamples(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);
            if (newElement != null)
            {
                if (secPerSampless != null)
                {
                    // Example: for [A, B] with reference A at index 0, After inserts at 1, giving
                    // [A, new, B]; Before inserts at 0, giving [new, A, B]. If the reference is
                    // absent, the list is left as it was.
                    if (reference != null)
                    {
                        int refIndex = secPerSampless.IndexOf(reference);
                        if (refIndex != -1)
                        {
                            if (positionReference == SclPosition.After)
                                refIndex++;
                            secPerSampless.Insert(refIndex, newElement);
                        }
                    }
                    else
                    {
                        if (positionReference == SclElement.SclPosition.After)
                            secPerSampless.Add(newElement);
                        else if (positionReference == SclElement.SclPosition.Before)
                            secPerSampless.Insert(0, newElement);
                    }
                }
            }
            return newElement;
        }

        /// <summary>
        /// Returns null when the node is null, else a list, possibly empty, of wrappers for the
        /// direct SecPerSamples children, in document order. The list is declared before it is
        /// filled so the declared instance receives them.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> newElements = null;
            if (parentElement == null)
                return newElements ;
            IEnumerable<XElement> xNodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SecPerSamples);

            newElements = new List<SclElement>();
            parentItem.DeclareElement(SclDef.SCL_E_SecPerSamples, newElements, false, false);
            
            foreach (XElement xNode in xNodes)
            {
                SecPerSamples.CreateAndAddToList(parentItem, xNode, newElements);
            }
            return newElements;
        }
    }
}
