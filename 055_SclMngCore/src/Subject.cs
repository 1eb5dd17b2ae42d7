/*
 * Wraps a Subject element with two string attributes, commonName and idHierarchy, and no child
 * collections. SMVSecurity loads its Subject children through LoadAndCreateList, adds them through
 * CreateAndAddToList and returns the single one from GetSubject. Loading, adding and duplication
 * all construct items through CreateAndAddToList, which registers the two attribute definitions
 * and inserts the item relative to an optional reference.
 */
using System.Collections.Generic;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class Subject : SclElement
    {
        public string GetValue()
        {
            // Concatenated text of the element and its descendants.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAcommonName
        {
            get { return GetAttribute(SclDef.SCL_A_commonName); }
            set { SetAttribute(SclDef.SCL_A_commonName, value); }
        }

        public string SclAidHierarchy
        {
            get { return GetAttribute(SclDef.SCL_A_idHierarchy); }
            set { SetAttribute(SclDef.SCL_A_idHierarchy, value); }
        }

        /// <summary>
        /// Deep-copies this Subject into the host's Subject list and attaches it to the host.
        /// </summary>
        public Subject Duplicate(SclElement sclElement = null, Subject reference = null, SclPosition positionReference = SclPosition.After)
        {
            Subject item = null;
            // Without sclElement the copy lands under this Subject's own parent; if there is no
            // parent either, null comes back.
            var host = sclElement == null ? GetParent() : sclElement;
            if (host != null)
            {
                var subjects = host.GetList(SclDef.SCL_E_Subject);
                if (subjects != null)
                {
                    // Deep copy of the XML, handed on with createXElement true.
                    var node = new XElement(this.GetXElement());
                    if (node != null)
                        item = CreateAndAddToList(host, node, subjects, true, reference, positionReference);
                }
            }
            return item;
        }

        public Subject(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false,
            Subject reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? (SclElement)reference : referenceNoTyped, positionReference)
        {
            // The typed reference is preferred over referenceNoTyped; a given parent receives this
            // item as a child before OnCreated runs.
            if (parent != null)
                GetParent().AddChild(this);

            OnCreated(sclMng, parent, xelement);
        }

        public static Subject CreateAndAddToList(SclElement parent, XElement node, List<SclElement> subjects = null,
            bool createXElement = false, Subject reference = null, SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            Subject item = null;
            // elementMng is consulted only when parent is null; with no manager at all, null is
            // returned.
            var mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sAD = null;
                var lAD = new List<SclAttributeDefinition>();
                if (lAD != null)
                {
                    // commonName is registered before idHierarchy; a null from either Create skips
                    // construction.
                    sAD = SclAttributeDefinition.Create(SclDef.SCL_A_commonName);
                    if (sAD != null)
                    {
                        lAD.Add(sAD);
                        sAD = SclAttributeDefinition.Create(SclDef.SCL_A_idHierarchy);
                        if (sAD != null)
                        {
                            lAD.Add(sAD);

                            item = new Subject(mng, parent, node, lAD, createXElement, reference, positionReference, referenceNoTyped);

                            if (item != null && subjects != null)
                            {
                                if (reference != null)
                                {
                                    // Example: list [P, Q, R] with reference R at index 2. After
                                    // raises the index to 3, which equals Count, so Insert
                                    // appends; Before inserts at 2, giving [P, Q, X, R]. A missing
                                    // reference leaves the item out of the list.
                                    var index = subjects.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclPosition.After)
                                            index++;
                                        subjects.Insert(index, item);
                                    }
                                }
                                else
                                if (positionReference == SclPosition.After)
                                    subjects.Add(item);
                                else
                                  if (positionReference == SclPosition.Before)
                                    subjects.Insert(0, item);
                            }
                        }
                    }
                }
            }
            return item;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> subjects = null;
            if (parentElement != null)
            {
                // Elements matches only direct children in the SCL namespace named Subject.
                var x = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_Subject);
                subjects = new List<SclElement>();
                // Declared on parentItem while empty, so the parent holds the same list that
                // receives each Subject; a null parentElement returns null without declaring
                // anything.
                parentItem.DeclareElement(SclDef.SCL_E_Subject, subjects, false, true);
                if (subjects != null)
                {
                    foreach (var node in x)
                        CreateAndAddToList(parentItem, node, subjects);
                }
            }
            return subjects;
        }
    }
}
