#define noETRACE
#define noWTRACE
#define noTRACE
#define noCONSOLE

using System;
using System.Xml.Linq;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using NLog;
using NLog.Filters;
using static SclMng.Core.SclElement;

namespace SclMng.Core
{
    /// <summary>
    /// 
    /// https://webstore.iec.ch/publication/61850   : IEC61850
    /// https://webstore.iec.ch/publication/6028    : IEC61850-7-2
    /// </summary>
	public class ConfSigRef : SclElement
    {
        #region Public properties

        /// <summary>
        /// Get the value of the current SCL item
        /// </summary>
        /// <returns></returns>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// Set the value of the current SCL item
        /// </summary>
        /// <param name="s"></param>
        public void SetValue(string s)
        {
            // Text edits go through SclOperation.EChange using this element's change-set value and
            // number.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Attribute max as a raw string. No numeric parse or range check is made here.
        /// </summary>
        public string SclAmax
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_max);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_max, value);
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Get Services property of current object
        /// </summary>
        /// <returns></returns>
        public Services GetServices()
        {
            // Returns null when the parent is not a Services element.
            return GetParent() as Services;
        }

        /// <summary>
        /// Duplicate object
        /// </summary>
        /// <param name="sclElement">parent of  the duplicated element</param>
        /// <param name="reference">reference element in the list</param>
        /// <param name="positionReference">Insert befor/position of the reference</param>
        /// <returns></returns>
        public ConfSigRef Duplicate(SclElement sclElement = null, ConfSigRef reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null if there is no target parent or it has no ConfSigRef list.
            ConfSigRef newConfSigRef = null;

            // The list and the parent of the copy come from sclElement when given, else from
            // GetParent().
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            if (sclPointer != null)
            {
                List<SclElement> confSigRefs = sclPointer.GetList(SclDef.SCL_E_ConfSigRef);

                if (confSigRefs != null)
                {
                    // Deep copy of the XML node, so the source is left as it is.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // createXElement true lets the base constructor place the copy next to
                        // reference in the XML.
                        newConfSigRef = CreateAndAddToList(sclPointer, duplicate, confSigRefs, true, reference, positionReference, null, null);
                    }
                }
            }

            return newConfSigRef;
        }
        #endregion

        #region Constructor

        /// <summary>
        /// The base constructor attaches the XML, then the element registers with its parent, then
        /// OnCreated runs.
        /// </summary>
        public ConfSigRef(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfSigRef reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference == null ? referenceNoTyped : reference, positionReference)
        {
            // Add current element to its parent list (based on its element name)
            if (parent != null)
                GetParent().AddChild(this);


            OnCreated(sclMng, parent, xelement);
        }

		#endregion

		#region Static methods

		/// <summary>
		/// Create and add to list
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		/// <param name="confSigRefs"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static ConfSigRef CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confSigRefs = null, bool createXElement = false, ConfSigRef reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfSigRef sclElement = null;

            // The parent's manager takes priority. Without a parent or elementMng the method
            // returns null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    SclAttributeDefinition sclAttributeDefinition = null;

                    // Attribute Definition 1 : max
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);

                    if (sclAttributeDefinition != null)
                    {
                        attributeDefinitions.Add(sclAttributeDefinition);

                        sclElement = new ConfSigRef(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);

                        if(sclElement != null)
                        {
                            if(confSigRefs != null)
                            {
                                // A reference that is not in the list gives -1, and then the
                                // element is attached to its parent but left out of this list.
                                if (reference != null)
                                {
                                    // index of reference element
                                    int indexOfReference = confSigRefs.IndexOf(reference as SclElement);

                                    if (indexOfReference != -1)
                                    {
                                        // After inserts one past the reference: reference at 0
                                        // gives an insert at 1.
                                        if (positionReference == SclPosition.After)
                                            indexOfReference++;

                                        confSigRefs.Insert(indexOfReference, sclElement);
                                    }
                                }
                                else
                                {
                                    // With no reference, After appends and Before inserts at the
                                    // head.
                                    if (positionReference == SclPosition.After)
                                        confSigRefs.Add(sclElement);
                                    else if (positionReference == SclPosition.Before)
                                        confSigRefs.Insert(0, sclElement);
                                }
                            }
                        }
                    }
                }
            }

            return sclElement;
        }

        /// <summary>
        /// Load from XML and create list of 'ConfSigRef'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> confSigRefs = null;

            if (parentElement != null)
            {
                // Only direct children in the SCL namespace are matched.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfSigRef);

                // Created and declared even when empty, so Duplicate can find it.
                confSigRefs = new List<SclElement>();

                parentItem.DeclareElement(SclDef.SCL_E_ConfSigRef, confSigRefs, limitToOne:false, isRelfectTopic:true);

                foreach (var element in elements)
                {
                    // Appended in document order because no reference is passed.
                    SclElement item = ConfSigRef.CreateAndAddToList(parentItem, element, confSigRefs);
                }
            }

            return confSigRefs;
        }
        #endregion
    }
}
