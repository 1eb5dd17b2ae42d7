/*
 * Wraps one GOOSESecurity node of an SCL XML tree as an SclElement with desc, name, serialNumber
 * and xferNumber attributes and four child lists: Text, Private, Subject and IssuerName.
 * CreateAndAddToList constructs the object, places it in its parent's list and only then fills the
 * child lists, calling each child type's LoadAndCreateList on the same XML node. The Add members
 * hand a child list to the child type's CreateAndAddToList, and the Remove members drop an item
 * from the list before calling RemoveChild. GetText, GetSubject and GetIssuerName return an item
 * only when exactly one is held, and GetPrivates returns a read-only copy.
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
using System.Collections.ObjectModel;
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
	public class GOOSESecurity : SclElement
    {
        #region Private members

        // Children

        /// <summary>
        ///  restricted to one element
        /// </summary>
        private List<SclElement> Texts;

        /// <summary>
        /// All four lists are assigned only in CreateAndAddToList; an object built through the
        /// constructor alone keeps them null, and the Remove and Get members then throw a
        /// NullReferenceException.
        /// </summary>
        private List<SclElement> Privates;

        /// <summary>
        ///  restricted to one element
        /// </summary>
        private List<SclElement> Subjects;

        /// <summary>
        ///  restricted to one element
        /// </summary>
        private List<SclElement> IssuerNames;
        #endregion

        //****************************************************
        // Properties

        #region Public properties

        /// <summary>
        /// Get the value of the current SCL item
        /// </summary>
        /// <returns></returns>
        public string GetValue()
        {
            // XElement.Value returns the joined text of all descendants, including the text inside
            // the Text, Private, Subject and IssuerName children.
            return GetXElement().Value;
        }

        /// <summary>
        /// Set the value of the current SCL item
        /// </summary>
        /// <param name="s"></param>
        public void SetValue(string s)
        {
            // Goes through SclOperation.EChange with the change-set value and number rather than
            // writing the XML node directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// The four attribute properties use the same SclDef names as the four definitions
        /// registered in CreateAndAddToList.
        /// </summary>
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

        public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_name, value);
            }
        }

        public string SclAserialNumber
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_serialNumber);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_serialNumber, value);
            }
        }

        public string SclAxferNumber
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_xferNumber);
            }

            set
            {
                SetAttribute(SclDef.SCL_A_xferNumber, value);
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Get AccessPoint property of current object
        /// </summary>
        /// <returns></returns>
        public AccessPoint GetAccessPoint()
        {
            // Null when there is no parent or the parent is not an AccessPoint.
            return GetParent() as AccessPoint;
        }

        /// <summary>
        /// Add Text
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Passes this object as the parent, the Texts list that GetText and RemoveText read,
            // createXElement true and no manager.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove Text
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public XElement RemoveText(Text text)
        {
            // The item leaves the list first; List.Remove returns false for an item it does not
            // hold, yet RemoveChild still runs and its XElement is returned.
            Texts.Remove(text);
            GetParent();
            return RemoveChild(text);
        }

        /// <summary>
        /// Add Private
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Same pattern as AddText, with the Privates list that GetPrivates copies.
            return Private.CreateAndAddToList(this, node, this.Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove Private
        /// </summary>
        /// <param name="private"></param>
        /// <returns></returns>
        public XElement RemovePrivate(Private @private)
        {
            // Removes from the Privates list, then calls RemoveChild whether or not the item was
            // in the list.
            this.Privates.Remove(@private);
            GetParent();
            return RemoveChild(@private);
        }

        /// <summary>
        /// Add Subject
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public Subject AddSubject(XElement node, Subject reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Hands over the Subjects list that GetSubject and RemoveSubject use.
            return Subject.CreateAndAddToList(this, node, this.Subjects, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove Subject
        /// </summary>
        /// <param name="subject"></param>
        /// <returns></returns>
        public XElement RemoveSubject(Subject subject)
        {
            // List removal comes before RemoveChild, as in RemoveText.
            this.Subjects.Remove(subject);
            GetParent();
            return RemoveChild(subject);
        }

        /// <summary>
        /// Add IssuerName
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public IssuerName AddIssuerName(XElement node, IssuerName reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            // Hands over the IssuerNames list that GetIssuerName and RemoveIssuerName use.
            return IssuerName.CreateAndAddToList(this, node, this.IssuerNames, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Remove IssuerName
        /// </summary>
        /// <param name="issuerName"></param>
        /// <returns></returns>
        public XElement RemoveIssuerName(IssuerName issuerName)
        {
            // Same order as the other Remove members: first the list, then RemoveChild.
            this.IssuerNames.Remove(issuerName);
            GetParent();
            return RemoveChild(issuerName);
        }

        /// <summary>
        /// Get Text if unique
        /// </summary>
        /// <returns></returns>
        public Text GetText()
        {
            Text text = null;

            // Example: Count 0 or 2 gives null, and only Count 1 returns the item; the as-cast
            // also gives null if that entry is not a Text.
            if (Texts.Count == 1)
                text = Texts.First() as Text;

            return text;
        }

        /// <summary>
        /// Get Privates
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a new list, so the read-only view is a snapshot; later AddPrivate or
            // RemovePrivate calls do not change what the caller holds.
            List<Private> privates = new List<Private>();
            {
                foreach(SclElement element in Privates)
                {
                    // Any entry that is not a Private becomes null here, so the result always has
                    // the same count as Privates.
                    privates.Add(element as Private);
                }
            }

            return privates.AsReadOnly();
        }

        /// <summary>
        /// Get Subject if unique
        /// </summary>
        /// <returns></returns>
        public Subject GetSubject()
        {
            Subject subject= null;

            // Same rule as GetText: null unless exactly one Subject is held.
            if (Subjects.Count == 1)
                subject= Subjects.First() as Subject;

            return subject;
        }

        /// <summary>
        /// Get IssuerName if unique
        /// </summary>
        /// <returns></returns>
        public IssuerName GetIssuerName()
        {
            IssuerName issuerName = null;

            // Null for zero or several IssuerName items; only a single one is returned.
            if (IssuerNames.Count == 1)
                issuerName = IssuerNames.First() as IssuerName;

            return issuerName;
        }

        /// <summary>
        /// Duplicate object
        /// </summary>
        /// <param name="sclElement">parent of  the duplicated element</param>
        /// <param name="reference">reference element in the list</param>
        /// <param name="positionReference">Insert befor/position of the reference</param>
        /// <returns></returns>
        public GOOSESecurity Duplicate(SclElement sclElement = null, GOOSESecurity reference = null, SclPosition positionReference = SclPosition.After)
        {
            GOOSESecurity newGOOSESecurity = null;

            // The list comes from sclElement when given, and the copy is attached to it too.
            SclElement sclPointer = sclElement == null ? GetParent() : sclElement;

            // With no given element and no parent, there is nothing to attach to and null is
            // returned.
            if (sclPointer != null)
            {
                // A null list means the target declares no GOOSESecurity list; the copy is then
                // skipped.
                List<SclElement> gOOSESecuritys = sclPointer.GetList(SclDef.SCL_E_GOOSESecurity);

                if (gOOSESecuritys != null)
                {
                    // The deep copy includes the Text, Private, Subject and IssuerName child
                    // nodes.
                    XElement duplicate = new XElement(GetXElement());

                    if (duplicate != null)
                    {
                        // CreateAndAddToList loads the child lists from the copied node, so the
                        // duplicate gets its own child objects rather than sharing the source's
                        // lists.
                        newGOOSESecurity = CreateAndAddToList(sclPointer, duplicate, gOOSESecuritys, true, reference, positionReference, null, null);
                    }
                }
            }

            return newGOOSESecurity;
        }
        #endregion

        //****************************************************        
        // Constructors

        #region Constructor

        public GOOSESecurity(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, GOOSESecurity reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
			: base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference == null ? referenceNoTyped : reference, positionReference)
        {
            // Add current element to its parent list (based on its element name)
            if (parent != null)
                GetParent().AddChild(this);


            // OnCreated runs before CreateAndAddToList loads the child lists, so all four lists
            // are still null at that point.
            OnCreated(sclMng, parent, xelement);
        }

		#endregion

		#region Static methods

		/// <summary>
		/// Create and add to list
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="node"></param>
		/// <param name="gOOSESecuritys"></param>
		/// <param name="createXElement"></param>
		/// <param name="reference"></param>
		/// <param name="positionReference"></param>
		/// <param name="elementMng"></param>
		/// <param name="referenceNoTyped"></param>
		/// <returns></returns>
		public static GOOSESecurity CreateAndAddToList(SclElement parent, XElement node, List<SclElement> gOOSESecuritys = null, bool createXElement = false, GOOSESecurity reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            GOOSESecurity sclElement = null;

            // The parent's manager is used when a parent exists; elementMng only applies without
            // one, and a missing manager returns null.
            SclElementMng sclMng = parent != null ? parent.GetMng() : elementMng;

            if (sclMng != null)
            {
                List<SclAttributeDefinition> attributeDefinitions = new List<SclAttributeDefinition>();

                if (attributeDefinitions != null)
                {
                    SclAttributeDefinition sclAttributeDefinition = null;

                    // Attribute Definition 1 : desc
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);

                    // The four definitions nest in the order desc, name, serialNumber, xferNumber;
                    // a null from any Create means no object is built.
                    if (sclAttributeDefinition != null)
                    {
                        attributeDefinitions.Add(sclAttributeDefinition);

                        // Attribute Definition 2 : name
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);

                        if (sclAttributeDefinition != null)
                        {
                            attributeDefinitions.Add(sclAttributeDefinition);

                            // Attribute Definition 3 : serialNumber
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_serialNumber, true);

                            if (sclAttributeDefinition != null)
                            {
                                attributeDefinitions.Add(sclAttributeDefinition);

                                // Attribute Definition 4 : xferNumber
                                sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_xferNumber, true);

                                if (sclAttributeDefinition != null)
                                {
                                    attributeDefinitions.Add(sclAttributeDefinition);

                                    // The constructor registers the object with its parent before
                                    // the list placement below.
                                    sclElement = new GOOSESecurity(sclMng, parent, node, attributeDefinitions, createXElement, reference, positionReference, referenceNoTyped);
                                    // List placement happens before the child lists are loaded, so
                                    // the object is already in its parent's list while its own
                                    // children are read.
                                    if (sclElement != null)
                                    {
                                        // add in list of children
                                        if (gOOSESecuritys != null)
                                        {
                                            // Example: list [P, Q, R] with reference Q at index 1;
                                            // After inserts at 2, giving [P, Q, new, R], and
                                            // Before inserts at 1, giving [P, new, Q, R].
                                            if (reference != null)
                                            {
                                                // index of reference element
                                                int indexOfReference = gOOSESecuritys.IndexOf(reference as SclElement);

                                                // If the reference is not found, the object stays
                                                // out of the list but its child lists are still
                                                // loaded.
                                                if (indexOfReference != -1)
                                                {
                                                    if (positionReference == SclPosition.After)
                                                        indexOfReference++;

                                                    gOOSESecuritys.Insert(indexOfReference, sclElement);
                                                }
                                            }
                                            else
                                            {
                                                // Without a reference, After appends and Before
                                                // inserts at index 0; other position values add it
                                                // nowhere.
                                                if (positionReference == SclPosition.After)
                                                    gOOSESecuritys.Add(sclElement);
                                                else if (positionReference == SclPosition.Before)
                                                    gOOSESecuritys.Insert(0, sclElement);
                                            }
                                        }

                                        // create and load children

                                        sclElement.Texts= Text.LoadAndCreateList(node, sclElement);
                                        // The four child lists are read from node, the same XML
                                        // element that was passed to the constructor.
                                        sclElement.Privates= Private.LoadAndCreateList(node, sclElement);
                                        sclElement.Subjects= Subject.LoadAndCreateList(node, sclElement);
                                        sclElement.IssuerNames= IssuerName.LoadAndCreateList(node, sclElement);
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
        /// Load from XML and create list of 'GOOSESecurity'
        /// </summary>
        /// <param name="parentElement">Xml element to read</param>
        /// <param name="parentItem">Describes housing SclElement</param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // list of children
            List<SclElement> gOOSESecuritys = null;

            // A null parentElement returns null without declaring a list; otherwise parentItem
            // must be non-null.
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace with this name are matched.
                IEnumerable<XElement> elements = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_GOOSESecurity);

                gOOSESecuritys = new List<SclElement>();

                // isRelfectTopic is false here, while ConfDataSet and FileHandling pass true; the
                // list is declared before it is filled, so the parent item holds the instance the
                // loop fills.
                parentItem.DeclareElement(SclDef.SCL_E_GOOSESecurity, gOOSESecuritys, limitToOne:false, isRelfectTopic:false);

                foreach (var element in elements)
                {
                    // Each node is appended in document order, and its own children are loaded
                    // inside CreateAndAddToList before the next node is read.
                    SclElement item = GOOSESecurity.CreateAndAddToList(parentItem, element, gOOSESecuritys);
                }
            }

            // Empty, not null, when no GOOSESecurity child exists.
            return gOOSESecuritys;
        }
        #endregion
    }
}
