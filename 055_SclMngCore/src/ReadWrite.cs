/*
 * Wraps ReadWrite elements of the SCL XML tree as SclElement objects that have no declared
 * attributes, only text and a link to a Services parent. LoadAndCreateList turns each ReadWrite
 * child of a parent XElement into a wrapper through CreateAndAddToList and keeps them in a list
 * declared on the parent wrapper. Each wrapper attaches itself to its parent in the constructor
 * before it is placed in the list. Duplicate copies the XML deeply and builds a new wrapper from
 * the copy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class ReadWrite : SclElement
    {
        public string GetValue()
        {
            return GetXElement().Value;
        }

        /// <summary>
        /// The text change is handed to SclOperation.EChange with the current change-set values
        /// rather than written to the XElement here.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(this.Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }
        /// <summary>
        /// Returns null when there is no parent or when the parent is not a Services.
        /// </summary>
        public Services GetServices()
        {
            return GetParent() as Services;
        }

        /// <summary>
        /// Returns null when there is no target parent or when the parent has no list under the
        /// ReadWrite element name. Otherwise the deep copy is wrapped with createXElement true and
        /// placed relative to reference.
        /// </summary>
        public ReadWrite Duplicate(SclElement sclElement = null, ReadWrite reference = null, SclElement.SclPosition positionReference = SclPosition.After)
        {
            ReadWrite result = null;
            SclElement parent = (sclElement == null) ? (GetParent()) : (sclElement);
            if (parent != null)
            {
                List<SclElement> list = parent.GetList(SclDef.SCL_E_ReadWrite);
                if (list != null)
                {
                    XElement element = new XElement(GetXElement());
                    if (element != null)
                    {
                        result = CreateAndAddToList(parent, element, list, true, reference, positionReference);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Passes the typed reference, or else referenceNoTyped, to the base constructor. It
        /// registers with the parent only when one was given, and calls OnCreated last.
        /// </summary>
        public ReadWrite(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ReadWrite reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? (reference) : (referenceNoTyped), positionReference)
        {
            if (parent != null)
            {
                this.GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }


        /// <summary>
        /// The attribute definition list is always empty for this type. Without a manager from
        /// parent or elementMng the method returns null.
        /// </summary>
        public static ReadWrite CreateAndAddToList(SclElement parent, XElement node, List<SclElement> readWrites = null, bool createXElement = false, ReadWrite reference = null, SclElement.SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            ReadWrite result = null;
            SclElementMng mng = (parent != null) ? (parent.GetMng()) : (elementMng);
            if (mng != null)
            {
                List<SclAttributeDefinition> attrs = new List<SclAttributeDefinition>();
                if (attrs != null)
                {
                    result = new ReadWrite(mng, parent, node, attrs, createXElement, reference, positionReference, referenceNoTyped);
                    if (result != null && readWrites != null)
                    {
                        // With a reference, After inserts just past it and other positions insert
                        // at its index; for example, a reference at index 0 with After places the
                        // new item at 1. A reference that is not found leaves the list unchanged.
                        if (reference != null)
                        {
                            int index = readWrites.IndexOf(reference);
                            {
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After)
                                    {
                                        index += 1;
                                    }
                                    readWrites.Insert(index, result);
                                }
                            }
                        }
                        else
                        {
                            if (positionReference == SclPosition.After)
                            {
                                readWrites.Add(result);
                            }
                            else if (positionReference == SclPosition.Begin)
                            {
                                readWrites.Insert(0, result);
                            }
                        }
                    }
                }
            }
            return result;
        }


        /// <summary>
        /// Returns null only for a null parentElement. Unlike ProtNs, it passes a fourth argument,
        /// true, to DeclareElement. Children are appended in document order.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            List<SclElement> list = null;
            if (parentElement != null)
            {
                var nodes = (from no in parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ReadWrite) select no);
                {
                    list = new List<SclElement>();
                    parentItem.DeclareElement(SclDef.SCL_E_ReadWrite, list, false, true);
                    foreach (var node in nodes)
                    {
                        SclElement childItem = CreateAndAddToList(parentItem, node, list);
                    }
                }
            }
            return list;
        }


    }
}
