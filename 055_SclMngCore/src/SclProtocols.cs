/*
 * Wraps three kinds of SCL XML element as SclElement subclasses that read and write the element's
 * text and a fixed set of attributes as strings. Text writes go through SclOperation.EChange,
 * together with the values of GetSclChangeSetValue and GetSclChangeSetNo. Each class follows the
 * same path. LoadAndCreateList picks the matching namespaced children of a parent XElement,
 * declares an empty list on the parent item and feeds each node to CreateAndAddToList.
 * CreateAndAddToList resolves a manager, builds the attribute definitions and constructs the
 * wrapper, which registers itself with its parent before OnCreated runs; it then places the
 * wrapper in the caller's list. Duplicate deep-copies the XML and reuses CreateAndAddToList to
 * attach the copy under a parent that already has a declared list.
 */
using System.Collections.Generic; 
using System.Xml.Linq; 
 

namespace SclMng.Core 
{
    /* Complex element "Subscription" */ 
    public class SupSubscription : SclElement 
    {
        ///***********************************************************
        //              Implementation
        ///***********************************************************
        public string GetValue() 
        {
            // XElement.Value joins the text of all descendant text nodes, so text inside nested
            // children is included in the result.
            return GetXElement().Value; 
        } 


        public void SetValue(string s) 
        {
            // The new text is not assigned to the XElement here; it is handed to
            // SclOperation.EChange with the change-set value and number as they stand at the
            // moment of the call.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); 
        } 




        /// <summary>
        /// The attribute is exposed as a raw string. The trailing type note is not enforced in this
        /// property, so any text reaches SetAttribute unchanged.
        /// </summary>
        public string SclAmaxGo //:TypeIntUnsignedValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_maxGo, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_maxGo); 
            } 
        } 


        /// <summary>
        /// Same raw-string handling as maxGo: no range or format check happens in this property.
        /// </summary>
        public string SclAmaxSv //:TypeIntUnsignedValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_maxSv, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_maxSv); 
            } 
        } 




        //***** Parent 
        public Services GetServices() 
        { 
            // Because of the as cast, this returns null both when there is no parent and when the
            // parent is some other SclElement type.
            return GetParent() as Services; 
        } 


        //***** Duplicate 
        public SupSubscription Duplicate(SclElement sclElement = null, SupSubscription reference = null, SclPosition positionReference = SclPosition.After) 
        { 
            SupSubscription element = null; 
            // With no explicit target, the copy becomes a sibling of this element under its
            // current parent. Passing another element places the copy under that element instead.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement; 
            if (parent != null) 
            { 
                // The target must already have a list declared under this element name, as
                // LoadAndCreateList does. If GetList yields null, nothing is copied and null is
                // returned.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_SupSubscription); 
                if (list != null) 
                { 
                    // The XElement copy constructor clones the whole subtree, including attributes
                    // and children, so later edits to the copy do not touch the source XML.
                    XElement node = new XElement(GetXElement()); 
                    if (node != null) 
                    { 
                        // The copy is attached under the target, whose list is searched. With
                        // createXElement true, the base constructor is passed the copied node to
                        // create.
                        element = CreateAndAddToList(parent, node, list, true, reference, positionReference); 
                    } 
                } 
            } 
            // Null means no copy was made: there was no parent, no declared list, or
            // CreateAndAddToList returned null.
            return element; 
        } 

        //***** Constructor 
        public SupSubscription(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, SupSubscription reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : 
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference) 
        {
            // The base constructor runs first. Only then is the wrapper registered on its parent,
            // so an element built without a parent is not added to any child collection.
            if (parent != null) 
            {
                GetParent().AddChild(this, 0); 
            } 

            // OnCreated is the last step and runs after registration with the parent, so it sees
            // the element already attached.
            OnCreated(sclMng, parent, xelement); 
        } 
        //***** CreateAndAddToList 
        public static SupSubscription CreateAndAddToList(SclElement parent, XElement node, List<SclElement> supSubscriptions = null, bool createXElement = false, SupSubscription reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null) 
        { 
            SupSubscription element = null; 
            // The parent's manager takes precedence, and elementMng is only a fallback for
            // parentless creation. If both are missing, no element is built and null is returned.
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng; 
            if (sclMng != null) 
            { 
                SclAttributeDefinition defMaxGo = null; 
                SclAttributeDefinition defMaxSv = null; 
                List<SclAttributeDefinition> defs = new List<SclAttributeDefinition>(); 
                if (defs != null) 
                { 
                    // Definitions for maxGo and then maxSv are collected in that order and handed
                    // to the constructor. If either SclAttributeDefinition.Create returns null,
                    // construction is skipped.
                    defMaxGo = SclAttributeDefinition.Create(SclDef.SCL_A_maxGo, true, null); 
                    if (defMaxGo != null) 
                    { 
                        defs.Add(defMaxGo); 
                        defMaxSv = SclAttributeDefinition.Create(SclDef.SCL_A_maxSv, true, null); 
                        if (defMaxSv != null) 
                        { 
                            defs.Add(defMaxSv); 
                            // Both reference arguments are forwarded. The base constructor
                            // receives the typed reference when one is given, and referenceNoTyped
                            // otherwise.
                            element = new SupSubscription(sclMng, parent, node, defs, createXElement, reference, positionReference, referenceNoTyped); 
                            // The list update is separate from construction. When no list is
                            // passed, the element is still created and attached to its parent but
                            // is not recorded anywhere else.
                            if ((element != null) && (supSubscriptions != null)) 
                            { 
                                if (reference != null) 
                                { 
                                    // Only the typed reference is searched for. If it is absent
                                    // from the list, IndexOf gives -1 and the element exists but
                                    // is left out of the list. Example: with the reference at
                                    // index 2, After inserts at 3, while Before inserts at 2 and
                                    // pushes the reference to 3.
                                    int index = supSubscriptions.IndexOf(reference); 
                                    if (index != -1) 
                                    { 
                                        if (positionReference == SclPosition.After) ++index; 
                                        supSubscriptions.Insert(index, element); 
                                    } 
                                } 
                                else 
                                { 
                                    // Without a typed reference, even when referenceNoTyped was
                                    // given, After appends and Before puts the element first. Any
                                    // other position value leaves the list unchanged.
                                    if (positionReference == SclPosition.After) 
                                    { 
                                        supSubscriptions.Add(element); 
                                    } 
                                    else if (positionReference == SclPosition.Before) 
                                    { 
                                        supSubscriptions.Insert(0, element); 
                                    } 
                                } 
                            } 
                        } 
                    } 
                } 
            } 
            return element; 
        } 
        //***** LoadAndCreateList 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        { 
            List<SclElement> supSubscriptions = null; 
            // A null parentElement returns null without declaring anything on parentItem.
            // parentItem itself is used without a null check.
            if (parentElement != null) 
            { 
                // Select and load "SupSubscription" element list 
                IEnumerable<XElement> xelementSupSubscriptions = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_SupSubscription); 
                supSubscriptions = new List<SclElement>(); 
                // The list is declared on parentItem before it is filled, so it is registered even
                // when no matching children exist. The loop then appends into that same list
                // object.
                parentItem.DeclareElement(SclDef.SCL_E_SupSubscription, supSubscriptions, false, true); 
                // Elements yields matches in document order, and only children in the SCL
                // namespace are picked up. CreateAndAddToList appends by default, so the list
                // order follows the XML.
                foreach (XElement node in xelementSupSubscriptions) 
                { 
                    // createXElement is left false for nodes read from the document, unlike
                    // Duplicate, which passes true for its freshly copied node.
                    CreateAndAddToList(parentItem, node, supSubscriptions); 
                } 
            } 
            return supSubscriptions; 
        } 
    } 


    /* Complex element "TimeSyncProt" */ 
    public class TimeSyncProt : SclElement 
    {
        ///***********************************************************
        //              Implementation
        ///***********************************************************
        public string GetValue() 
        {
            // As in SupSubscription, the text of all descendants is concatenated.
            return GetXElement().Value; 
        } 


        public void SetValue(string s) 
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); 
        } 




        /// <summary>
        /// The four protocol flags are stored as strings. Their values are not checked or
        /// normalised here.
        /// </summary>
        public string SclAc37_238 //:TypeTrueFalseValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_c37_238, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_c37_238); 
            } 
        } 


        public string SclAiec61850_9_3 //:TypeTrueFalseValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_iec61850_9_3, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_iec61850_9_3); 
            } 
        } 


        public string SclAother //:TypeTrueFalseValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_other, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_other); 
            } 
        } 


        public string SclAsntp //:TypeTrueFalseValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_sntp, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_sntp); 
            } 
        } 




        //***** Duplicate 
        public TimeSyncProt Duplicate(SclElement sclElement = null, TimeSyncProt reference = null, SclPosition positionReference = SclPosition.After) 
        { 
            TimeSyncProt element = null; 
            // The target defaults to the current parent. Null is returned when the target has no
            // declared TimeSyncProt list.
            SclElement parent = (sclElement == null) ? GetParent() : sclElement; 
            if (parent != null) 
            { 
                List<SclElement> list = parent.GetList(SclDef.SCL_E_TimeSyncProt); 
                if (list != null) 
                { 
                    XElement node = new XElement(GetXElement()); 
                    if (node != null) 
                    { 
                        // The copy is attached under the target, whose list it joins.
                        element = CreateAndAddToList(parent, node, list, true, reference, positionReference); 
                    } 
                } 
            } 
            return element; 
        } 

        //***** Constructor 
        public TimeSyncProt(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, TimeSyncProt reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : 
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference) 
        {
            if (parent != null) 
            {
                // Registration happens whenever a parent was passed, and always before OnCreated.
                GetParent().AddChild(this, 0); 
            } 

            OnCreated(sclMng, parent, xelement); 
        } 
        //***** CreateAndAddToList 
        public static TimeSyncProt CreateAndAddToList(SclElement parent, XElement node, List<SclElement> timeSyncProts = null, bool createXElement = false, TimeSyncProt reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null) 
        { 
            TimeSyncProt element = null; 
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng; 
            if (sclMng != null) 
            { 
                SclAttributeDefinition defC37_238 = null; 
                SclAttributeDefinition defIec61850_9_3 = null; 
                SclAttributeDefinition defOther = null; 
                SclAttributeDefinition defSntp = null; 
                List<SclAttributeDefinition> defs = new List<SclAttributeDefinition>(); 
                if (defs != null) 
                { 
                    // Definitions are built in the order c37_238, iec61850_9_3, other, sntp. A
                    // null from any Create stops the chain, so no element is constructed and null
                    // is returned.
                    defC37_238 = SclAttributeDefinition.Create(SclDef.SCL_A_c37_238, true, null); 
                    if (defC37_238 != null) 
                    { 
                        defs.Add(defC37_238); 
                        defIec61850_9_3 = SclAttributeDefinition.Create(SclDef.SCL_A_iec61850_9_3, true, null); 
                        if (defIec61850_9_3 != null) 
                        { 
                            defs.Add(defIec61850_9_3); 
                            defOther = SclAttributeDefinition.Create(SclDef.SCL_A_other, true, null); 
                            if (defOther != null) 
                            { 
                                defs.Add(defOther); 
                                defSntp = SclAttributeDefinition.Create(SclDef.SCL_A_sntp, true, null); 
                                if (defSntp != null) 
                                { 
                                    defs.Add(defSntp); 
                                    element = new TimeSyncProt(sclMng, parent, node, defs, createXElement, reference, positionReference, referenceNoTyped); 
                                    if ((element != null) && (timeSyncProts != null)) 
                                    { 
                                        if (reference != null) 
                                        { 
                                            // A typed reference that is not found in timeSyncProts
                                            // leaves the new element out of the list, although it
                                            // stays attached to its parent.
                                            int index = timeSyncProts.IndexOf(reference); 
                                            if (index != -1) 
                                            { 
                                                if (positionReference == SclPosition.After) ++index; 
                                                timeSyncProts.Insert(index, element); 
                                            } 
                                        } 
                                        else 
                                        { 
                                            // With no typed reference, After appends, Before
                                            // inserts at index 0, and any other position value
                                            // leaves the list untouched.
                                            if (positionReference == SclPosition.After) 
                                            { 
                                                timeSyncProts.Add(element); 
                                            } 
                                            else if (positionReference == SclPosition.Before) 
                                            { 
                                                timeSyncProts.Insert(0, element); 
                                            } 
                                        } 
                                    } 
                                } 
                            } 
                        } 
                    } 
                } 
            } 
            return element; 
        } 
        //***** LoadAndCreateList 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        { 
            List<SclElement> timeSyncProts = null; 
            if (parentElement != null) 
            { 
                // Select and load "TimeSyncProt" element list 
                IEnumerable<XElement> xelementTimeSyncProts = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_TimeSyncProt); 
                timeSyncProts = new List<SclElement>(); 
                // The list is declared before the loop, so an empty list is still registered on
                // parentItem.
                parentItem.DeclareElement(SclDef.SCL_E_TimeSyncProt, timeSyncProts, false, true); 
                foreach (XElement node in xelementTimeSyncProts) 
                { 
                    CreateAndAddToList(parentItem, node, timeSyncProts); 
                } 
            } 
            // This is null only when parentElement was null. Otherwise it is a list, possibly
            // empty, in document order.
            return timeSyncProts; 
        } 
    } 


    /* Complex element "ValueHandling" */ 
    public class ValueHandling : SclElement 
    {
        ///***********************************************************
        //              Implementation
        ///***********************************************************
        public string GetValue() 
        {
            return GetXElement().Value; 
        } 


        public void SetValue(string s) 
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s); 
        } 




        /// <summary>
        /// setToRO is a single string attribute, and this property does no true/false validation.
        /// </summary>
        public string SclAsetToRO //:TypeTrueFalseValue, 
        { 
            set
            { 
                SetAttribute(SclDef.SCL_A_setToRO, value); 
            } 

            get
            { 
                return GetAttribute(SclDef.SCL_A_setToRO); 
            } 
        } 




        //***** Parent 
        public Services GetServices() 
        { 
            // Returns null when the element has no parent or when the parent is not a Services
            // element.
            return GetParent() as Services; 
        } 


        //***** Duplicate 
        public ValueHandling Duplicate(SclElement sclElement = null, ValueHandling reference = null, SclPosition positionReference = SclPosition.After) 
        { 
            ValueHandling element = null; 
            SclElement parent = (sclElement == null) ? GetParent() : sclElement; 
            if (parent != null) 
            { 
                // Without a declared ValueHandling list on the target, Duplicate returns null and
                // no XML is copied.
                List<SclElement> list = parent.GetList(SclDef.SCL_E_ValueHandling); 
                if (list != null) 
                { 
                    // This deep copy of the subtree leaves the source element unmodified.
                    XElement node = new XElement(GetXElement()); 
                    if (node != null) 
                    { 
                        // The copy is attached under the target.
                        element = CreateAndAddToList(parent, node, list, true, reference, positionReference); 
                    } 
                } 
            } 
            return element; 
        } 

        //***** Constructor 
        public ValueHandling(SclElementMng sclMng, SclElement parent, XElement xelement, List<SclAttributeDefinition> sclAttributeDefinition = null, bool createXElement = false, ValueHandling reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null) : 
            base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, (reference != null) ? reference : referenceNoTyped, positionReference) 
        {
            if (parent != null) 
            {
                GetParent().AddChild(this, 0); 
            } 

            // OnCreated runs after the optional parent registration, as in the other two classes.
            OnCreated(sclMng, parent, xelement); 
        } 
        //***** CreateAndAddToList 
        public static ValueHandling CreateAndAddToList(SclElement parent, XElement node, List<SclElement> valueHandlings = null, bool createXElement = false, ValueHandling reference = null, SclPosition positionReference = SclPosition.After, SclElementMng elementMng = null, SclElement referenceNoTyped = null) 
        { 
            ValueHandling element = null; 
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng; 
            if (sclMng != null) 
            { 
                SclAttributeDefinition defSetToRO = null; 
                List<SclAttributeDefinition> defs = new List<SclAttributeDefinition>(); 
                if (defs != null) 
                { 
                    // Only one definition is needed for this element. If Create returns null, no
                    // element is built.
                    defSetToRO = SclAttributeDefinition.Create(SclDef.SCL_A_setToRO, true, null); 
                    if (defSetToRO != null) 
                    { 
                        defs.Add(defSetToRO); 
                        element = new ValueHandling(sclMng, parent, node, defs, createXElement, reference, positionReference, referenceNoTyped); 
                        if ((element != null) && (valueHandlings != null)) 
                        { 
                            if (reference != null) 
                            { 
                                int index = valueHandlings.IndexOf(reference); 
                                if (index != -1) 
                                { 
                                    // Example: with the reference at index 0, After inserts at 1,
                                    // while Before gives the new element index 0.
                                    if (positionReference == SclPosition.After) ++index; 
                                    valueHandlings.Insert(index, element); 
                                } 
                            } 
                            else 
                            { 
                                // A position that is neither After nor Before adds nothing to the
                                // list.
                                if (positionReference == SclPosition.After) 
                                { 
                                    valueHandlings.Add(element); 
                                } 
                                else if (positionReference == SclPosition.Before) 
                                { 
                                    valueHandlings.Insert(0, element); 
                                } 
                            } 
                        } 
                    } 
                } 
            } 
            return element; 
        } 
        //***** LoadAndCreateList 
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem) 
        { 
            List<SclElement> valueHandlings = null; 
            if (parentElement != null) 
            { 
                // Select and load "ValueHandling" element list 
                IEnumerable<XElement> xelementValueHandlings = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_ValueHandling); 
                valueHandlings = new List<SclElement>(); 
                // The list is registered on parentItem before filling, so it exists even with no
                // ValueHandling children.
                parentItem.DeclareElement(SclDef.SCL_E_ValueHandling, valueHandlings, false, true); 
                foreach (XElement node in xelementValueHandlings) 
                { 
                    CreateAndAddToList(parentItem, node, valueHandlings); 
                } 
            } 
            // This is null only when parentElement was null. Otherwise the list may be empty and
            // follows document order.
            return valueHandlings; 
        } 
    } 
} 
