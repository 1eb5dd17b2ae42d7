/*
 * Models an SCL LDevice element together with typed lists of its Text, Private, LN0, LN and
 * AccessControl children. Instances are built through CreateAndAddToList. It declares the desc,
 * inst and ldName attributes, runs the constructor that attaches the object to its parent, places
 * the object in the caller's list and then loads each child list from the XML node.
 * LoadAndCreateList makes one object per LDevice child of an XML parent and registers that list on
 * the parent under the LDevice element name, which is where Duplicate later finds it. Each Add
 * method inserts into one typed list, and each Remove method takes the child out of that list and
 * then detaches it with RemoveChild.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class LDevice : SclElement
    {
        /// <summary>
        /// These lists are filled only by CreateAndAddToList, after construction. They stay null
        /// for an object made by calling the constructor directly, and the getters below then
        /// throw.
        /// </summary>
        private List<SclElement> Texts;
        private List<SclElement> Privates;
        private List<SclElement> LN0s;
        private List<SclElement> LNs;
        private List<SclElement> AccessControls;

        /// <summary>
        /// Runs at the end of the constructor, before the child lists are loaded, so code here
        /// cannot rely on them.
        /// </summary>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
        }

        /// <summary>
        /// LN0 entries come first, then LNs, each in list order. The result wraps a new list, so
        /// later adds are not reflected in it.
        /// </summary>
        public ReadOnlyCollection<LNBase> GetLNBases()
        {
            List<LNBase> sclElt = new List<LNBase>();
            foreach (SclElement element in LN0s)
            {
                sclElt.Add(element as LNBase);
            }
            foreach (SclElement element in LNs)
            {
                sclElt.Add(element as LNBase);
            }
            return sclElt.AsReadOnly();
        }

        public override void BuildExtension()
        {
            base.BuildExtension();
        }

        public string GetValue()
        {
            // XElement.Value joins the text of this element and all of its descendants.
            return (GetXElement().Value);
        }

        public void SetValue(string s)
        {
            // The change goes through SclOperation.EChange, with this element's change-set value
            // and number, instead of writing the XElement directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// These properties wrap the three attributes declared in CreateAndAddToList.
        /// </summary>
        public string SclAdesc { get { return GetAttribute(SclDef.SCL_A_desc); } set { SetAttribute(SclDef.SCL_A_desc, value); } }
        public string SclAinst { get { return GetAttribute(SclDef.SCL_A_inst); } set { SetAttribute(SclDef.SCL_A_inst, value); } }
        public string SclAldName { get { return GetAttribute(SclDef.SCL_A_ldName); } set { SetAttribute(SclDef.SCL_A_ldName, value); } }

        public Server GetServer()
        {
            // Returns null when the parent is not a Server.
            return GetParent() as Server;
        }

        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return (Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped));
        }

        public XElement RemoveText(Text text)
        {
            // The object is dropped from Texts before RemoveChild detaches it; the returned
            // XElement is whatever RemoveChild gives back.
            Texts.Remove(text);
            var parent = GetParent();
            return (RemoveChild(text));
        }

        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return (Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped));
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);
            var parent = GetParent();
            return (RemoveChild(@private));
        }

        public LN0 AddLN0(XElement node, LN0 reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return (LN0.CreateAndAddToList(this, node, LN0s, true, reference, positionReference, null, referenceNoTyped));
        }

        public XElement RemoveLN0(LN0 lN0)
        {
            LN0s.Remove(lN0);
            var parent = GetParent();
            return (RemoveChild(lN0));
        }

        public LN AddLN(XElement node, LN reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return (LN.CreateAndAddToList(this, node, LNs, true, reference, positionReference, null, referenceNoTyped));
        }
        public XElement RemoveLN(LN lN)
        {
            LNs.Remove(lN);
            var parent = GetParent();
            return (RemoveChild(lN));
        }

        public AccessControl AddAccessControl(XElement node, AccessControl reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null)
        {
            return (AccessControl.CreateAndAddToList(this, node, AccessControls, true, reference, positionReference, null, referenceNoTyped));
        }

        public XElement RemoveAccessControl(AccessControl accessControl)
        {
            AccessControls.Remove(accessControl);
            var parent = GetParent();
            return (RemoveChild(accessControl));
        }

        public Text GetText()
        {
            Text serviceType = null;
            // Returns null unless exactly one Text exists, so zero or several both give null;
            // GetLN0 and GetAccessControl follow the same rule.
            if (Texts.Count == 1)
            {
                serviceType = Texts.First() as SclMng.Core.Text;
            }
            return (serviceType);
        }

        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Builds a new read-only copy, as GetLNs does.
            List<Private> sclPrivates = new List<Private>();
            foreach (SclElement @private in Privates)
            {
                sclPrivates.Add(@private as Private);
            }
            return sclPrivates.AsReadOnly();
        }

        public LN0 GetLN0()
        {
            LN0 lN0 = null;
            if (LN0s.Count == 1)
            {
                lN0 = LN0s.First() as SclMng.Core.LN0;
            }
            return (lN0);
        }

        public ReadOnlyCollection<LN> GetLNs()
        {
            List<LN> lns = new List<LN>();
            foreach (SclElement ln in LNs)
            {
                lns.Add(ln as LN);
            }
            return lns.AsReadOnly();
        }

        public AccessControl GetAccessControl()
        {
            AccessControl accessControl = null;
            if (AccessControls.Count == 1)
            {
                accessControl = AccessControls.First() as SclMng.Core.AccessControl;
            }
            return (accessControl);
        }

        public LDevice Duplicate(SclElement sclElement = null, LDevice reference = null, SclPosition positionReference = SclElement.SclPosition.After)
        {
            LDevice instance = null;
            // The copy goes under sclElement, or under this object's own parent when sclElement is
            // null.
            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // The target parent needs a list declared under the LDevice name, as
                // LoadAndCreateList declares; otherwise null is returned and nothing is copied.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_LDevice);
                if (list != null)
                {
                    // The XElement copy constructor makes a deep copy, and CreateAndAddToList
                    // reloads the clone's children into new objects instead of sharing this
                    // instance's ones.
                    XElement clone = new XElement(GetXElement());
                    if (clone != null)
                    {
                        // The new instance is attached to the list's owner.
                        instance = CreateAndAddToList(parent, clone, list, true, reference, positionReference, null, null);
                    }
                }
            }
            return instance;
        }

        /// <summary>
        /// The element is positioned by reference when one is given, otherwise by referenceNoTyped,
        /// and then registers itself with its parent through AddChild.
        /// </summary>
        public LDevice(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, LDevice reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElement referenceNoTyped = null) :
               base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference != null ? reference : referenceNoTyped, positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this);
            }
            OnCreated(sclMng, parent, xelement);
        }

        public static LDevice CreateAndAddToList(SclElement parent, XElement node, List<SclElement> lDevices = null, bool createXElement = false, LDevice reference = null, SclPosition positionReference = SclElement.SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            LDevice instance = null;
            // elementMng is used only when there is no parent; with neither available, null is
            // returned.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;
            if (mng != null)
            {
                SclAttributeDefinition sclAttributeDefinition = null;
                List<SclAttributeDefinition> sclAttributes = new List<SclAttributeDefinition>();
                if (sclAttributes != null)
                {
                    sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true, null);
                    if (sclAttributeDefinition != null)
                    {
                        sclAttributes.Add(sclAttributeDefinition);
                        sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_inst, true, null);
                        if (sclAttributeDefinition != null)
                        {
                            sclAttributes.Add(sclAttributeDefinition);
                            sclAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_ldName, true, null);
                            if (sclAttributeDefinition != null)
                            {
                                sclAttributes.Add(sclAttributeDefinition);
                                instance = new LDevice(mng, parent, node, sclAttributes, createXElement, reference, positionReference, referenceNoTyped);
                                if (instance != null)
                                {
                                    if (lDevices != null)
                                    {
                                        // Placement example: with list [A, B] and reference A,
                                        // After inserts at index 1 giving [A, new, B], and Before
                                        // inserts at index 0. If the reference is not in the list,
                                        // the instance is still created but is left out of the
                                        // list.
                                        if (reference != null)
                                        {
                                            int index = lDevices.IndexOf(reference);
                                            if (index != -1)
                                            {
                                                if (positionReference == SclElement.SclPosition.After)
                                                {
                                                    index++;
                                                }
                                                lDevices.Insert(index, instance);
                                            }
                                        }
                                        else
                                        {
                                            // Without a reference, After appends and Before puts
                                            // the instance at the front.
                                            if (positionReference == SclElement.SclPosition.After)
                                            {
                                                lDevices.Add(instance);
                                            }
                                            else if (positionReference == SclElement.SclPosition.Before)
                                            {
                                                lDevices.Insert(0, instance);
                                            }
                                        }
                                    }
                                    // Children are read from node only after the object and its
                                    // place in the list exist.
                                    instance.Texts = Text.LoadAndCreateList(node, instance);
                                    instance.Privates = Private.LoadAndCreateList(node, instance);
                                    instance.LN0s = LN0.LoadAndCreateList(node, instance);
                                    instance.LNs = LN.LoadAndCreateList(node, instance);
                                    instance.AccessControls = AccessControl.LoadAndCreateList(node, instance);
                                }
                            }
                        }
                    }
                }
            }
            return instance;
        }

        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // Returns null for a null parentElement; otherwise it returns a list, possibly empty,
            // that is declared on parentItem before being filled.
            List<SclElement> list = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> element = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_LDevice);
                list = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_LDevice, list);
                foreach (XElement elt in element)
                {
                    // No reference is passed, so each LDevice is appended in document order.
                    LDevice.CreateAndAddToList(parentItem, elt, list);
                }
            }
            return list;
        }
    }
}
