/*
 * Wraps an SCL SmvOpts element whose seven attributes are exposed as string properties and whose
 * parent is expected to be a SampledValueControl. CreateAndAddToList registers the seven attribute
 * definitions and constructs the wrapper, which attaches itself to its parent. It then positions
 * the wrapper in the caller's list and loads no child lists. LoadAndCreateList builds a wrapper
 * for every matching child node, and Duplicate builds one from a deep copy of this element's XML.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SmvOpts : SclElement
    {

        /// <summary>
        /// Returns the concatenated text content of the element, as XElement.Value does.
        /// </summary>
        public String GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// The new text is written via SclOperation.EChange with the current change-set value and
        /// number.
        /// </summary>
        public void SetValue(String s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Each property maps one attribute, keyed by an SclDef constant, to a plain string without
        /// parsing or validation. The same seven names are registered as attribute definitions in
        /// CreateAndAddToList.
        /// </summary>
        public String SclAdataSet
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_dataSet);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_dataSet, value);
            }
        }

        public String SclArefreshTime
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_refreshTime);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_refreshTime, value);
            }
        }

        public String SclAsampleRate
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_sampleRate);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_sampleRate, value);
            }
        }

        public String SclAsampleSynchronized
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_sampleSynchronized);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_sampleSynchronized, value);
            }
        }

        public String SclAsecurity
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_security);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_security, value);
            }
        }

        public String SclAsynchSourceId
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_synchSourceId);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_synchSourceId, value);
            }
        }

        public String SclAtimestamp
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_timestamp);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_timestamp, value);
            }
        }

        /// <summary>
        /// Null when the parent is not a SampledValueControl, because of the as cast.
        /// </summary>
        public SampledValueControl GetSampledValueControl()
        {
            return GetParent() as SampledValueControl;
        }


        /// <summary>
        /// Returns null when there is no parent or the parent has no list under the SmvOpts name.
        /// Otherwise it builds a wrapper over a deep XElement copy and places it by reference and
        /// positionReference. SampledValueControl.GetSmvOpts returns null once its list holds two
        /// entries, so a copy placed in that same list makes GetSmvOpts return null there.
        /// </summary>
        public SmvOpts Duplicate(SclElement sclElement = null, SmvOpts reference = null, SclPosition positionReference = SclPosition.After)
        {
            SmvOpts retValue = null;
            // The copy goes under the supplied element, which also gives the list.
            SclElement parent = sclElement==null?GetParent():sclElement;
            if (parent == null)
                return retValue;
            List<SclElement> sclElements = parent.GetList(SclDef.SCL_E_SmvOpts);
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
        /// Reference, when non-null, is the anchor given to the base, otherwise referenceNoTyped.
        /// The object then registers with its parent through AddChild, and OnCreated is called
        /// last.
        /// </summary>
        public SmvOpts(SclElementMng sclMng
            , SclElement parent
            , XElement xelement
            , List<SclAttributeDefinition> sclAttributeDefinition = null
            , bool createXElement = false
            , SmvOpts reference = null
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
        /// Factory used for loading, adding and duplicating. It takes the manager from parent, or
        /// from elementMng only when parent is null, and returns null without one.
        /// </summary>
        public static SmvOpts CreateAndAddToList(SclElement parent, System.Xml.Linq.XElement node
            , List<SclElement> smvOptss = null
            , bool createXElement = false
            , SmvOpts reference = null
            , SclPosition positionReference = SclPosition.After
            , SclElementMng elementMng = null
            , SclElement referenceNoTyped = null)
        {
            SmvOpts newElement = null;
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng == null)
                return newElement;
            SclAttributeDefinition sclAttribute = null;
            List<SclAttributeDefinition> sclAttributeDefinition = new List<SclAttributeDefinition>();
            if (sclAttributeDefinition == null)
                return newElement;
            
            // The seven attributes are registered one after another; a null from any
            // SclAttributeDefinition.Create makes the method return null before construction.
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_dataSet, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_refreshTime, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_sampleRate, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_sampleSynchronized, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_security, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_synchSourceId, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            
            sclAttribute = SclAttributeDefinition.Create(SclDef.SCL_A_timestamp, true);
            if (sclAttribute == null)
                return newElement;
            sclAttributeDefinition.Add(sclAttribute);
            // Construction attaches the wrapper to its parent; placement in the caller's list
            // follows below.
            newElement = new SmvOpts(sclMng, parent, node, sclAttributeDefinition, createXElement, reference, positionReference, referenceNoTyped);
            if (newElement != null)
            {
                if (smvOptss != null)
                {
                    // For [A, B, C] with reference C at index 2, After inserts at 3, appending to
                    // give [A, B, C, new], and Before inserts at 2, giving [A, B, new, C]. If
                    // reference is not in the list, the list is unchanged while the element is
                    // still returned.
                    if (reference != null)
                    {
                        int refIndex = smvOptss.IndexOf(reference);
                        if (refIndex != -1)
                        {
                            if (positionReference == SclPosition.After)
                                refIndex++;
                            smvOptss.Insert(refIndex, newElement);
                        }
                    }
                    else
                    {
                        // With no reference, After appends, Before inserts at index 0, and any
                        // other position value adds nothing.
                        if (positionReference == SclElement.SclPosition.After)
                            smvOptss.Add(newElement);
                        else if (positionReference == SclElement.SclPosition.Before)
                            smvOptss.Insert(0, newElement);
                    }
                }
            }
            return newElement;
        }

        /// <summary>
        /// Returns null for a null node, else a list, possibly empty, with one wrapper for each
        /// direct SmvOpts child in the SCL namespace, in document order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> newElements = null;
            if (parentElement == null)
                return newElements ;
            IEnumerable<XElement> xNodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SmvOpts);

            newElements = new List<SclElement>();
            // Declared before filling so the declared list receives every entry. Unlike the
            // sibling element classes, the fourth argument passed to DeclareElement here is true.
            parentItem.DeclareElement(SclDef.SCL_E_SmvOpts, newElements, false, true);
            
            foreach (XElement xNode in xNodes)
            {
                SmvOpts.CreateAndAddToList(parentItem, xNode, newElements);
            }
            return newElements;
        }
    }
}
