/*
 * Wraps one ConfDataSet node of an SCL XML tree as an SclElement carrying three string attributes:
 * max, maxAttributes and modify. LoadAndCreateList finds the matching child nodes of a parent
 * node, registers one shared list on the parent item and fills it through CreateAndAddToList.
 * CreateAndAddToList builds the attribute definitions, constructs the object and places it in that
 * list. Duplicate deep-copies the XML node and sends the copy down the same CreateAndAddToList
 * path, so loaded items and copies are placed by one rule.
 */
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
	public class ConfDataSet : SclElement
    {
        #region Public properties

        /// <summary>
        /// Get the value of the current SCL item
        /// </summary>
        /// <returns></returns>
        public string GetValue()
        {
            // Reads the text straight from the XML node; XElement.Value joins the text of every
            // descendant text node, so nested child elements add their text too.
            return GetXElement().Value;
        }

        /// <summary>
        /// Set the value of the current SCL item
        /// </summary>
        /// <param name="s"></param>
        public void SetValue(string s)
        {
            // Writing goes through SclOperation.EChange with the current change-set value and
            // number, not through the XML node directly, so reading and writing take different
            // paths.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// These properties use the same SclDef names that CreateAndAddToList registers as
        /// attribute definitions; keep the two in step when adding an attribute.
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

        public string SclAmaxAttributes
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_maxAttributes);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_maxAttributes, value);
            }
        }

        public string SclAmodify
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_modify);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_modify, value);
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
            // The as-cast yields null when there is no parent or the parent is another SclElement
            // type.
            return GetParent() as Services;
        }

        /// <summary>
        /// Duplicate object
        /// </summary>
        /// <param name="sclElement">parent of  the duplicated element</param>
        /// <param name="reference">reference element in the list</param>
        /// <param name="positionReference">Insert befor/position of the reference</param>
        /// <returns></returns>
        public ConfDataSet Duplicate(SclElement sclElement = null, ConfDataSet reference = null, SclPosition positionReference = SclPosition.After)
        {
            ConfDataSet newConfDataSet = null;

            // The list comes from sclElement when it is given, and the copy is attached to
            // the same element, so the list and the XML parent stay in step.
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            if (sclPointer != null)
            {
                // A null list means the target declares no list under this element name; then
                // nothing is copied and null is returned.
                List<SclElement> confDataSets = sclPointer.GetList(SclDef.SCL_E_ConfDataSet);

                if (confDataSets != null)
                {
                    // The XElement copy constructor copies the whole subtree, so the duplicate
                    // shares no nodes with the source.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // createXElement is true here, while LoadAndCreateList leaves it false for
                        // nodes read from the document.
                        newConfDataSet = CreateAndAddToList(sclPointer, duplicate, confDataSets, true, reference, positionReference, null, null);
                    }
                }
            }

            return newConfDataSet;
        }
        #endregion

        #region Constructor

        /// <summary>
        /// The typed reference wins when both are given; referenceNoTyped is only used when
        /// reference is null.
        /// </summary>
        public ConfDataSet(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ConfDataSet reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
		/// <param name="confDataSets"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static ConfDataSet CreateAndAddToList(SclElement parent, XElement node, List<SclElement> confDataSets = null, bool createXElement = false, ConfDataSet reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ConfDataSet sclElement = null;

            // A given parent supplies the manager and elementMng is then ignored; with no parent
            // and no elementMng, nothing is created and null is returned.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    SclAttributeDefinition sclAttributeDefinition = null;

                    // Attribute Definition 1 : max
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_max, true);

                    // The nesting keeps the definitions in the order max, maxAttributes, modify,
                    // and if Create returns null for any of them no object is built.
                    if (sclAttributeDefinition != null)
                    {

                        attributeDefinitions.Add(sclAttributeDefinition);

                        // Attribute Definition 2 : maxAttributes
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_maxAttributes, true);

                        if (sclAttributeDefinition != null)
                        {
                            attributeDefinitions.Add(sclAttributeDefinition);

                            // Attribute Definition 3 : modify
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_modify, true);

                            if (sclAttributeDefinition != null)
                            {
                                attributeDefinitions.Add(sclAttributeDefinition);

                                // The constructor has already called AddChild on the parent, so
                                // that link exists even when the list step below adds nothing.
                                sclElement = new ConfDataSet(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                if (sclElement != null)
                                {
                                    if (confDataSets != null)
                                    {
                                        // Example: list [A, B, C] with reference B at index 1;
                                        // After moves the index to 2, giving [A, B, new, C], and
                                        // Before keeps 1, giving [A, new, B, C].
                                        if (reference != null)
                                        {
                                            // index of reference element
                                            int indexOfReference = confDataSets.IndexOf(reference as SclElement);

                                            // A reference not found in the list leaves the list
                                            // unchanged, though the object is still returned.
                                            if (indexOfReference != -1)
                                            {
                                                if (positionReference == SclPosition.After)
                                                    indexOfReference++;

                                                confDataSets.Insert(indexOfReference, sclElement);
                                            }
                                        }
                                        else
                                        {
                                            // With no reference, After appends and Before puts the
                                            // item first; any other position value adds it to no
                                            // list.
                                            if (positionReference == SclPosition.After)
                                                confDataSets.Add(sclElement);
                                            else if (positionReference == SclPosition.Before)
                                                confDataSets.Insert(0, sclElement);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return sclElement;
        }

        /// <summary>
        /// Load from XML and create list of 'ConfDataSet'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> confDataSets = null;

            // A null parentElement gives null and declares nothing; otherwise parentItem must not
            // be null.
            if (parentElement != null)
            {
                // Matches only direct children with this name in the SCL namespace.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ConfDataSet);

                confDataSets = new List<SclElement>();

                // The list is declared before it is filled, and the same instance is then filled,
                // so the parent item holds every item loaded below; limitToOne false allows
                // several.
                parentItem.DeclareElement(SclDef.SCL_E_ConfDataSet, confDataSets, limitToOne:false, isRelfectTopic:true);

                foreach (var element in elements)
                {
                    SclElement item = ConfDataSet.CreateAndAddToList(parentItem, element, confDataSets);
                }
            }

            // Returns an empty list, not null, when the node has no matching children.
            return confDataSets;
        }
        #endregion
    }
}
