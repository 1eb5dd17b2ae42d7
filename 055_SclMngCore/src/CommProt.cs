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
	public class CommProt : SclElement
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
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Attribute ipv6, read and written through the base class helpers; the attribute
        /// definition for it is registered in CreateAndAddToList.
        /// </summary>
        public string SclAipv6
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ipv6);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_ipv6, value);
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
            // Returns null when the parent is not a Services element, for example when the element
            // was created without a parent.
            return GetParent() as Services;
        }

        /// <summary>
        /// Duplicate object
        /// </summary>
        /// <param name="sclElement">parent of  the duplicated element</param>
        /// <param name="reference">reference element in the list</param>
        /// <param name="positionReference">Insert befor/position of the reference</param>
        /// <returns></returns>
        public CommProt Duplicate(SclElement sclElement = null, CommProt reference = null, SclPosition positionReference = SclPosition.After)
        {
            // Returns null if there is no target parent or the parent declares no CommProt list.
            CommProt newCommProt = null;

            // The target list comes from sclElement when it is given, and the copy is attached
            // to that same element.
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            if (sclPointer != null)
            {
                List<SclElement> commProts = sclPointer.GetList(SclDef.SCL_E_CommProt);

                if (commProts != null)
                {
                    // The XElement copy constructor makes a deep copy of the attributes and
                    // children, so editing the duplicate leaves the source XML as it is.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // createXElement is true here, so the base constructor places the copied
                        // node relative to reference and positionReference, not where the source
                        // node sits.
                        newCommProt = CreateAndAddToList(sclPointer, duplicate, commProts, true, reference, positionReference, null, null);
                    }
                }
            }

            return newCommProt;
        }
        #endregion

        #region Constructor

        /// <summary>
        /// Order matters: the base constructor attaches the XML first, then the element registers
        /// itself with the parent, and OnCreated runs last when the object is complete.
        /// </summary>
        public CommProt(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, CommProt reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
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
		/// <param name="commProts"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static CommProt CreateAndAddToList(SclElement parent, XElement node, List<SclElement> commProts = null, bool createXElement = false, CommProt reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            // Returns null when no manager can be found; the manager comes from the parent, and
            // elementMng is used only when the parent is null.
            CommProt sclElement = null;

            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    SclAttributeDefinition sclAttributeDefinition = null;

                    // Attribute Definition 1 : ipv6
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ipv6, true);

                    if (sclAttributeDefinition != null)
                    {
                        attributeDefinitions.Add(sclAttributeDefinition);

                        sclElement = new CommProt(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                        if (sclElement != null)
                        {
                            if(commProts != null)
                            {
                                // A reference that is not in the list gives index -1, and then the
                                // new element is left out of the list even though it was already
                                // built and added to the parent.
                                if (reference != null)
                                {
                                    // index of reference element
                                    int indexOfReference = commProts.IndexOf(reference as SclElement);

                                    if (indexOfReference != -1)
                                    {
                                        // After means the slot just past the reference: a
                                        // reference at index 2 gives an insert at 3.
                                        if (positionReference == SclPosition.After)
                                            indexOfReference++;

                                        commProts.Insert(indexOfReference, sclElement);
                                    }
                                }
                                else
                                {
                                    // With no reference, After appends to the end and Before puts
                                    // the element at index 0. Any other position leaves it out of
                                    // the list.
                                    if (positionReference == SclPosition.After)
                                        commProts.Add(sclElement);
                                    else if (positionReference == SclPosition.Before)
                                        commProts.Insert(0, sclElement);
                                }
                            }
                        }
                    }
                }
            }

            return sclElement;
        }

        /// <summary>
        /// Load from XML and create list of 'CommProt'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> commProts = null;

            if (parentElement != null)
            {
                // Only direct children in the SCL namespace are matched. An unqualified CommProt
                // child is not loaded.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_CommProt);

                // An empty list is still created and declared when there are no matches, so
                // GetList finds it later for Duplicate. Only a null parentElement gives null.
                commProts = new List<SclElement>();

                // The list is declared before it is filled, so children created in the loop
                // already find it on the parent.
                parentItem.DeclareElement(SclDef.SCL_E_CommProt, commProts, limitToOne:false, isRelfectTopic:true);

                foreach (var element in elements)
                {
                    // The return value is not needed: CreateAndAddToList appends each item in
                    // document order because no reference is passed.
                    SclElement item = CommProt.CreateAndAddToList(parentItem, element, commProts);
                }
            }

            return commProts;
        }
        #endregion
    }
}
