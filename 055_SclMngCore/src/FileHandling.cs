/*
 * Wraps one FileHandling node of an SCL XML tree as an SclElement with three string attributes:
 * ftp, ftps and mms. LoadAndCreateList declares a list on the parent item and fills it with one
 * object per matching child node by calling CreateAndAddToList. That method registers the three
 * attribute definitions, constructs the object and inserts it relative to an optional reference.
 * Duplicate copies the XML subtree and reuses the same creation path with createXElement set to
 * true.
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
	public class FileHandling : SclElement
    {
        #region Public properties

        /// <summary>
        /// Get the value of the current SCL item
        /// </summary>
        /// <returns></returns>
        public string GetValue()
        {
            // The text comes from XElement.Value, which joins all descendant text nodes.
            return GetXElement().Value;
        }

        /// <summary>
        /// Set the value of the current SCL item
        /// </summary>
        /// <param name="s"></param>
        public void SetValue(string s)
        {
            // SclOperation.EChange receives the XML element together with the change-set value and
            // number; GetValue does not read through it.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// ftp, ftps and mms map onto the attribute definitions built in CreateAndAddToList, under
        /// the same SclDef names.
        /// </summary>
        public string SclAftp
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ftp);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_ftp, value);
            }
        }

        public string SclAftps
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ftps);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_ftps, value);
            }
        }

        public string SclAmms
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_mms);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_mms, value);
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
            // Returns null if the parent is missing or is not a Services object.
            return GetParent() as Services;
        }

        /// <summary>
        /// Duplicate object
        /// </summary>
        /// <param name="sclElement">parent of  the duplicated element</param>
        /// <param name="reference">reference element in the list</param>
        /// <param name="positionReference">Insert befor/position of the reference</param>
        /// <returns></returns>
        public FileHandling Duplicate(SclElement sclElement = null, FileHandling reference = null, SclPosition positionReference = SclPosition.After)
        {
            FileHandling newFileHandling = null;

            // The list is looked up on sclElement when given, and the copy is attached to that
            // same element.
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            // Without a given element and without a parent, there is no list to use and null is
            // returned.
            if (sclPointer != null)
            {
                // The copy is skipped if the target element declares no FileHandling list.
                List<SclElement> fileHandlings = sclPointer.GetList(SclDef.SCL_E_FileHandling);

                if (fileHandlings != null)
                {
                    // Copying the XElement also copies its attributes and children, so edits to
                    // the copy do not reach the source node.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // The copy goes through the same placement rules as loaded items, with no
                        // manager and no untyped reference.
                        newFileHandling = CreateAndAddToList(sclPointer, duplicate, fileHandlings, true, reference, positionReference, null, null);
                    }
                }
            }

            return newFileHandling;
        }
        #endregion

        #region Constructor

        /// <summary>
        /// The base constructor runs first; the object then registers with its parent through
        /// AddChild, and OnCreated runs last.
        /// </summary>
        public FileHandling(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, FileHandling reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
		/// <param name="fileHandlings"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static FileHandling CreateAndAddToList(SclElement parent, XElement node, List<SclElement> fileHandlings = null, bool createXElement = false, FileHandling reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            FileHandling sclElement = null;

            // The parent's manager takes precedence; elementMng only matters when parent is null,
            // and a null manager ends the method with null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    SclAttributeDefinition sclAttributeDefinition = null;

                    // Attribute Definition 1 : ftp
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ftp, true);

                    // Each later definition is created only after the earlier one succeeded, so a
                    // failed Create for ftp, ftps or mms means no object and a null result.
                    if (sclAttributeDefinition != null)
                    {
                        attributeDefinitions.Add(sclAttributeDefinition);

                        // Attribute Definition 2 : ftps
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ftps, true);

                        if (sclAttributeDefinition != null)
                        {
                            attributeDefinitions.Add(sclAttributeDefinition);

                            // Attribute Definition 3 : mms
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_mms, true);

                            if (sclAttributeDefinition != null)
                            {
                                attributeDefinitions.Add(sclAttributeDefinition);

                                // Whether the XML node is created or used as is depends on
                                // createXElement, which the base constructor receives.
                                sclElement = new FileHandling(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                if (sclElement != null)
                                {
                                    if (fileHandlings != null)
                                    {
                                        // Example: with list [X, Y] and reference X at index 0,
                                        // After inserts at 1 giving [X, new, Y], and Before
                                        // inserts at 0 giving [new, X, Y].
                                        if (reference != null)
                                        {
                                            // index of reference element
                                            int indexOfReference = fileHandlings.IndexOf(reference as SclElement);

                                            // IndexOf returning -1 means the reference is not in
                                            // this list, and the new object is then kept out of
                                            // it.
                                            if (indexOfReference != -1)
                                            {
                                                if (positionReference == SclPosition.After)
                                                    indexOfReference++;

                                                fileHandlings.Insert(indexOfReference, sclElement);
                                            }
                                        }
                                        else
                                        {
                                            // No reference: After adds at the end and Before at
                                            // index 0; other position values leave the list
                                            // untouched.
                                            if (positionReference == SclPosition.After)
                                                fileHandlings.Add(sclElement);
                                            else if (positionReference == SclPosition.Before)
                                                fileHandlings.Insert(0, sclElement);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Null is returned only when the manager is missing or an attribute definition fails.
            return sclElement;
        }

        /// <summary>
        /// Load from XML and create list of 'FileHandling'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> fileHandlings = null;

            // If parentElement is null, no list is declared and null is returned; parentItem is
            // dereferenced only on the non-null path.
            if (parentElement != null)
            {
                // Elements returns direct children only, matched by SCL namespace plus local name.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_FileHandling);

                fileHandlings = new List<SclElement>();

                // Declaring before filling lets the parent item hold the same list instance that
                // the loop fills.
                parentItem.DeclareElement(SclDef.SCL_E_FileHandling, fileHandlings, limitToOne:false, isRelfectTopic:true);

                foreach (var element in elements)
                {
                    // Each node is appended in document order, since no reference is passed and
                    // the position defaults to After.
                    SclElement item = FileHandling.CreateAndAddToList(parentItem, element, fileHandlings);
                }
            }

            // The list is empty rather than null when no child matches.
            return fileHandlings;
        }
        #endregion
    }
}
