/*
 * Wraps one XElement of an SCL document in an object tree. Each SclElement registers its XElement
 * with a shared SclElementMng, so any XML node can be mapped back to its wrapper. It keeps tree
 * children for BuildExtension, named child lists declared by subclasses, and a separate set of
 * links to other elements outside the XML hierarchy. Attribute writes are accepted only for names
 * in its attribute definitions. Every XML change goes through SclOperation, tagged with the
 * manager's change-set name and number. Private children are found by their registered type and
 * created on demand.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    /**
     * Describes an Scl Element. Started to describes LN and DataType Template, but evolved to any SCL Element
     * */
    public class SclElement
    {
        /// <summary>
        /// Wrapped XML node. It may be null, and GetPos, GetAttribute, the Private methods and
        /// links to this element all depend on it being set.
        /// </summary>
        protected XElement Element;
        /// <summary>
        /// Shared registry that maps XElements to wrappers; it is also the source of the change set
        /// and of the SCL root.
        /// </summary>
        protected SclElementMng SElementMng;
        protected SclElement Parent;
        /// <summary>
        /// Tree children added through AddChild; BuildExtension recurses over them and NbChildren
        /// counts them.
        /// </summary>
        protected List<SclElement> SclElements;
        /// <summary>
        /// Child lists declared by name through DeclareElement. The dictionary stores the caller's
        /// own list instances, so items the caller adds later also show up here.
        /// </summary>
        Dictionary< String, List<SclElement> > SclElementXmlLinkSDict;
        /// <summary>
        /// Links to related elements outside the XML hierarchy, keyed by the destination's XML
        /// local name.
        /// </summary>
        Dictionary<String, List<SclElement>> SclElementNoXmlLinkSDict;
        /// <summary>
        /// Names accepted by SetAttribute and GetRegisteredAttribute. It must be non-null before
        /// those are called, which SetAttrsIfNotInitialized can arrange.
        /// </summary>
        protected List<SclAttributeDefinition> AttributeDefinitionS;

        /// <summary>
        /// Advances a fresh enumerator index + 1 times and returns Current, so index 0 gives the
        /// first item and index 2 gives the third.
        /// </summary>
        public static T ElementAt<T>(IEnumerable<T> items, int index)
        {
            using (var enumerator = items.GetEnumerator())
            {
                for (int i = 0; i <= index; i++)
                    enumerator.MoveNext();
                return enumerator.Current;
            }
        }

        /// <summary>
        /// Goes through the manager's SCL, so SetSCL must have been called on the manager first.
        /// </summary>
        public SclRoot GetRoot()
        {
            return this.SCL.Root; 
        }
        // e.g. sclElementName is "LNodeType"
        internal List<SclElement> GetList(String sclElementName)
        {
            // Returns the stored list itself, not a copy, or null when the name was never
            // declared.
            List<SclElement> list = null;
            SclElementXmlLinkSDict.TryGetValue(sclElementName, out list);
            return list;
        }

        // e.g. sclElementName is "LNodeType"
        internal void DeclareElement(String sclElementName, List<SclElement> l, Boolean limitToOne = false, Boolean isRelfectTopic = false)
        {
            // A second declaration of the same name only writes a trace entry, and the first list
            // stays.
            if (GetList(sclElementName) == null)
            {
                SclElementXmlLinkSDict.Add(sclElementName, l);
            }
            else
            {
                logger.Trace(sclElementName);
            }
        }

        public SCL SCL
        {
            get { return GetMng().SCL; }
        }

        /// <summary>
        /// Registers the XElement with the manager before any insertion, so the mapping exists even
        /// when no insertion happens. With createXElement, the node is placed next to reference if
        /// one is given, otherwise under the parent's XElement; with neither, nothing is inserted.
        /// </summary>
        public SclElement(SclElementMng sclElementMng, SclElement parent = null, XElement xelement = null, List<SclAttributeDefinition>
                              sclAttrs = null, Boolean createXElement = false, SclElement reference= null, SclPosition positionReference=SclPosition.After)
        {
            Element = xelement;
            SElementMng = sclElementMng;
            Parent = parent;
            AttributeDefinitionS = sclAttrs;
            SclElements = new List<SclElement>();
            SclElementXmlLinkSDict = new Dictionary<string, List<SclElement>>();
            SclElementNoXmlLinkSDict = new Dictionary<String, List<SclElement>>(); 
            if (xelement != null)
            {
                sclElementMng.Declare(xelement, this);
            }

            if(createXElement)
            {
                AddXelement(xelement, (parent != null)? parent.GetXElement():null, (reference != null)?reference.GetXElement():null, positionReference);
            }

        }

        public SclElementMng GetMng()
        {
            return SElementMng;
        }

        /// <summary>
        /// Walks the declared lists in the dictionary's enumeration order up to the key equal to
        /// name, and returns the last item of the last non-empty list met before it. Example: with
        /// Private=[p], LNodeType=[] and DOType=[d1,d2], name "DOType" gives p, while an undeclared
        /// name scans every key and gives d2.
        /// </summary>
        public SclElement GetPreviousSclElement(String name)
        {
            SclElement previous = null;
            List<SclElement> pList = null;
            foreach (String key in SclElementXmlLinkSDict.Keys)
            {
                if (key.Equals(name))
                {
                    break;
                }
                List<SclElement> l = SclElementXmlLinkSDict[key];
                if (l.Count > 0)
                {
                    pList = l;
                }

            }  
            if (pList != null)
            {
                previous = pList.Last();
            }

            return previous;
        }


        /// <summary>
        /// Appends this element's list for name[0] to r, then recurses into every item of every
        /// declared list, so matches come out depth-first with a parent's before its children's.
        /// Only the first name is looked at, and at least one name is required.
        /// </summary>
        ReadOnlyCollection<SclElement> GetSclElemDescendants(ref ReadOnlyCollection<SclElement> r, params String[] name)
        {
            List<SclElement> current;
            if (SclElementXmlLinkSDict.TryGetValue(name[0], out current))
            {
                r = r.Concat(current).ToList().AsReadOnly();
            }

            foreach( List<SclElement> value in SclElementXmlLinkSDict.Values)
            {
                foreach (SclElement c in value )
                {
                    r = c.GetSclElemDescendants(ref r, name);
                }
            }
            return r;
        }

        public ReadOnlyCollection<SclElement> GetSclElemDescendants(params String[] name)
        {
            // Starts from an empty collection; each level rebuilds it with Concat and hands the
            // new one back through ref.
            ReadOnlyCollection<SclElement> r = new List<SclElement>().AsReadOnly();

            r = GetSclElemDescendants(ref r, name);

            return r;
        }

        /// <summary>
        /// Null when there is no manager or the manager holds no change set; the two methods below
        /// then fall back to defaults.
        /// </summary>
        SclChangeSet GetChangeSet() 
        {
            SclChangeSet changeSet = null;
            if (SElementMng != null)
            {
                changeSet = SElementMng.GetChangetSet();
            }

            return changeSet;
        }
        public String GetSclChangeSetValue()
        {
            String value = SclChangeSet.DefaultChangeSetName;
            SclChangeSet changeSet = GetChangeSet();
            if(changeSet != null)
            {
                value = changeSet.Name;
            }

            return value;
        }
        /// <summary>
        /// With a change set present, each call takes a number from GetAndIncNo, so every XML
        /// operation below consumes one. Without a change set the number is always 1.
        /// </summary>
        public int GetSclChangeSetNo()
        {
            int value = 1;
            SclChangeSet changeSet = GetChangeSet();
            if (changeSet != null)
            {
                value = changeSet.GetAndIncNo();
            }

            return value;
        }

        /**
        * Called when attached to the SclElementmng. Declared item are then usable and member fields are also set 
        * */
        public virtual void  OnCreated(SclElementMng sclMng, SclElement parent =null, XElement xelement=null) 
        { 
        }

        /**
         * Call when set was done from another element. For example GSEControl calls this when DataSet is set
         * OnGseControlSetDataSet
         * */
       public virtual Boolean OnLinkSet(SclElement element) {
            return true;
        }


        // position
        public int GetPos()
        {
            // Zero-based index among sibling elements of any name; an element preceded by two
            // siblings returns 2.
            return Element.ElementsBeforeSelf().Count();
        }

        // Made necessary for SclLNodeType and SclDataTypeTempate ReletedDaObject
        public void SetAttrsIfNotInitialized(SclElement e2)
        {
            // Assigns the reference, so both elements then share the same definition list.
            if (AttributeDefinitionS == null)
            {
                AttributeDefinitionS = e2.AttributeDefinitionS;
            }
        }

        // xml
        public XElement GetXElement()
        {
            return Element;
        }

        public String GetAttribute(String name)
        {
            String value = null;

            if (Element.Attribute(name) != null)
            {
                value = Element.Attribute(name).Value;
            }

            return value;
        }

        public SclAttributeDefinition CheckAttribute(String name)
        {
            // Exact, case-sensitive name match; returns null when the name is not defined.
            return AttributeDefinitionS.Find(x => x.Name == name);

        }

        /// <summary>
        /// Returns null both when the name has no definition and when the attribute is absent from
        /// the XML.
        /// </summary>
        public String GetRegisteredAttribute(String name)
        {
            String value = null;

            if (CheckAttribute(name) != null)
            {
                value = GetAttribute(name);
            }

            return value;
        }

        public void SetAttribute(String name, String value)
        {
            // Names without a definition are ignored without error. Otherwise the write is logged
            // with a fresh change-set number, and it is skipped when the value is unchanged.
            if (CheckAttribute(name) != null)
            {
                SclOperation.AAddOrChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), name, value);
            }
        }


        // parent
        public SclElement GetParent()
        {
            return Parent;
        }

        // 
        public virtual void BuildExtension()
        {
            // Depth-first over the tree children only, not over declared lists or links.
            foreach (SclElement s in SclElements)
            {
                s.BuildExtension();
            }
        }
        // child add in tres
        internal void AddChild(SclElement sclElement, int pos =0) 
        {
                // Adds to the tree list only; the XML is not touched here, see AddXelement.
                SclElements.Add(sclElement); 
        }

        internal void AddXelement(XElement toAdd, XElement father, XElement sibling, SclPosition pos)
        {
            // A sibling takes priority over father. BeforeOrFirst and its aliases insert before
            // the sibling or as father's first child; any other value inserts after the sibling or
            // as father's last child. With both null, nothing is inserted.
            if (sibling != null)
            {
                if (pos == SclPosition.BeforeOrFirst)
                {
                    SclOperation.EAddBefore(toAdd, GetSclChangeSetValue(), GetSclChangeSetNo(), sibling);
                }
                else
                { 
                    SclOperation.EAddAfter(toAdd, GetSclChangeSetValue(), GetSclChangeSetNo(), sibling);
                }
            }
            else if(father != null)
            {
                if (pos == SclPosition.BeforeOrFirst)
                {
                    SclOperation.EAddFirst(toAdd, GetSclChangeSetValue(), GetSclChangeSetNo(), father);
                }
                else
                {
                    SclOperation.EAdd(toAdd, GetSclChangeSetValue(), GetSclChangeSetNo(), father);
                }
            }
        }

        /// <summary>
        /// Removes the child's XML node with a logged ERemove, unregisters it from the manager and
        /// drops it from the tree list; declared lists and links are left as they are. Returns the
        /// detached XElement, or null when the child had none.
        /// </summary>
        internal XElement RemoveChild(SclElement sclElement)
        {
            XElement ret = null;

            if (sclElement.Element != null)
            {
                ret = sclElement.Element;
                SclOperation.ERemove(sclElement.Element,GetSclChangeSetValue(), GetSclChangeSetNo());
                sclElement.GetMng().Remove(ret);
            }
            SclElements.Remove(sclElement); 

            return ret;
        }

        /// <summary>
        /// The aliases all share the two underlying values, so First, Begin and
        /// SCL_POSITION_BEFORE, for example, all compare equal to BeforeOrFirst.
        /// </summary>
        public enum SclPosition
        {
            BeforeOrFirst,
            After,
            Before = BeforeOrFirst, First = BeforeOrFirst, Begin = BeforeOrFirst, Beginning = BeforeOrFirst,
            SCL_POSITION_BEFORE = BeforeOrFirst, SELEM_POSITION_FIRST = BeforeOrFirst, SCL_POSITION_AFTER = After, SELEM_POSITION_AFTER = After
        }




        // Number of chilren in tree
        public int NbChildren() 
        {
            return SclElements.Count();
        }

 
        /**
         * Private element handling
         * */
        public Private AddOrUpdatePrivate(String type, out String value)
        {
            Private ret = null;
            value = null;
            // Matches Private children by their registered wrapper's type, so each Private child
            // must already be registered as a Private for the lookup to work.
            IEnumerable<XElement> prives = Element.Elements(SclDef.ns_scl + SclDef.SCL_E_Private).Where(
                      el => (GetMng().GetSclElem(el) as Private).SclAtype == type);

            // found it ? get value
            if (prives.Count() == 1)
            {
                SclElement e = GetMng().GetSclElem(prives.First());
                if (e is Private)
                {
                    ret = (Private)(e);
                    value = ret.GetValue();
                }
            }
            // is it not there ? it is created with empty stty
            else
            {
                // Zero matches, and also several, lead here: a new Private with only the type
                // attribute is created as the first child, and value stays null.
                XElement xPrivate = new XElement(SclDef.ns_scl + SclDef.SCL_E_Private, new XAttribute(SclDef.SCL_A_type, type));
                ret = Private.CreateAndAddToList(this, xPrivate, GetList(SclDef.SCL_E_Private), true, null, SclPosition.BeforeOrFirst, null, null);
                
            }

            return ret;
        }

        public String AddOrUpdatePrivate(String type, String value)
        {
            String oldvalue = null;
            // Returns the previous content, or null when the Private was just created.
            Private ret = AddOrUpdatePrivate(type, out oldvalue);

            if (ret != null)
            {
                ret.SetValue(value);
            }
            return oldvalue;
        }


        public String GetPrivate(String type, out Private priv)
        {
            String stty = null;
            priv = null;
            // Returns null and leaves priv null unless exactly one Private of that type exists.
            IEnumerable<XElement> list = Element.Elements(SclDef.ns_scl + SclDef.SCL_E_Private).Where(
                      el => (SElementMng.GetSclElem(el) as Private).SclAtype == type);

            // found it ? get value
            if (list.Count() == 1)
            {
              SclElement s =  SElementMng.GetSclElem(list.First());
                if( s is Private )
                {
                    priv = (Private)(s);
                    stty = priv.GetValue();
                }
            }

            return stty;
        }


        // link management

        public ReadOnlyCollection<SclElement> GetSclElemLinks( String name)
        {
            ReadOnlyCollection<SclElement> roc = null;
            List<SclElement> list;
            // Returns null, not an empty collection, when no link of that element name was ever
            // added.
            if( SclElementNoXmlLinkSDict.TryGetValue(name, out list))
            {
                roc = list.AsReadOnly();
            }

            return roc;
        }

        public SclElement GetSclElemLink(String name)
        {
            SclElement sclElem = null;
            ReadOnlyCollection<SclElement> list = GetSclElemLinks(name);
            // Null when there is no link, or more than one.
            if( (list != null) && (list.Count() == 1)  )
            {
                sclElem = list.First();
            }

            return sclElem;
        }

        
        
        /// <summary>
        /// Links both ways, so each side can find the other by the other's element name.
        /// </summary>
        public void AddOrUpdateLinkAndReverse(SclElement destination)
        {
            this.AddOrUpdateLink(destination);
            destination.AddOrUpdateLink(this);
        }

        public void AddOrUpdateLink(SclElement destination)
        {
            List<SclElement> sclElems;
            // Keyed by the destination's XML local name, so destination must have an XElement;
            // repeated calls add no duplicates.
            if (!SclElementNoXmlLinkSDict.TryGetValue(destination.Element.Name.LocalName, out sclElems))
            {
                sclElems = new List<SclElement>();
                SclElementNoXmlLinkSDict.Add(destination.Element.Name.LocalName, sclElems);
            }
            if (!sclElems.Contains(destination))
            {
                sclElems.Add(destination);
            }
        }



        public void RemoveLink(SclElement sclElem)
        {
            List<SclElement> sclElems;
            if (SclElementNoXmlLinkSDict.TryGetValue(sclElem.Element.Name.LocalName, out sclElems))
            {
                // The list is kept even when it becomes empty, so GetSclElemLinks then returns an
                // empty collection rather than null.
                sclElems.Remove(sclElem);
            }
        }
        private static Logger logger = LogManager.GetCurrentClassLogger();
    }
}
