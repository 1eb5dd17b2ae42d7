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
	public class ConfLdName : SclElement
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
            // Goes through SclOperation.EChange so the text edit uses the element's change-set
            // value and number.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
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
        public ConfLdName Duplicate(SclElement sclElement = null, ConfLdName reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null if there is no target parent or it has no ConfLdName list.
            ConfLdName newConfLdName = null;

            // The list is looked up on sclElement when given, and the copy is attached to that
            // same element.
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            if (sclPointer != null)
            {
                List<SclElement> confLdNames = sclPointer.GetList(SclDef.SCL_E_ConfLdName);

                if (confLdNames != null)
                {
                    // Deep copy of the XML node, so the source is left as it is.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // createXElement true places the copied node relative to reference in the
                        // XML.
                        newConfLdName = CreateAndAddToList(sclPointer, duplicate, confLdNames, true, reference, positionReference, null, null);
                    }
                }
            }

            return newConfLdName;
        }
        #endregion

        #region Constructor

        /// <summary>
        /// The XML is attached in the base constructor before the element registers with its
        /// parent, then OnCreated runs.
        /// </summary>
        public ConfLdName(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfLdName reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
		/// <param name="confLdNames"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static ConfLdName CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confLdNames = null, bool createXElement = false, ConfLdName reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfLdName sclElement = null;

            // The manager comes from the parent, or from elementMng when there is no parent. With
            // neither, the method returns null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                // ConfLdName declares no attributes, so the definition list passed on is always
                // empty.
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    sclElement = new ConfLdName(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                    if (sclElement != null)
                    {
                        if(confLdNames != null)
                        {
                            // A reference missing from the list gives -1, and then the new element
                            // is created and attached but not listed.
                            if (reference != null)
                            {
                                // index of reference element
                                int indexOfReference = confLdNames.IndexOf(reference as SclElement);

                                if (indexOfReference != -1)
                                {
                                    // After puts the element one past the reference: reference at
                                    // 1 gives an insert at 2.
                                    if (positionReference == SclPosition.After)
                                        indexOfReference++;

                                    confLdNames.Insert(indexOfReference, sclElement);
                                }
                            }
                            else
                            {
                                // With no reference, After appends and Before inserts at index 0.
                                if (positionReference == SclPosition.After)
                                    confLdNames.Add(sclElement);
                                else if (positionReference == SclPosition.Before)
                                    confLdNames.Insert(0, sclElement);
                            }
                        }
                    }
                }
            }

            return sclElement;
        }

        /// <summary>
        /// Load from XML and create list of 'ConfLdName'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> confLdNames = null;

            if (parentElement != null)
            {
                // Only direct children in the SCL namespace are loaded.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfLdName);

                // Created and declared even when empty, so GetList still finds it for Duplicate.
                confLdNames = new List<SclElement>();

                parentItem.DeclareElement(SclDef.SCL_E_ConfLdName, confLdNames, limitToOne:false, isRelfectTopic:true);

                foreach (var element in elements)
                {
                    // Appended in document order since no reference is passed.
                    SclElement item = ConfLdName.CreateAndAddToList(parentItem, element, confLdNames);
                }
            }

            return confLdNames;
        }
        #endregion
    }
}
