/*
 * Wraps one SCL DataSet XML element as an SclElement that exposes its desc and name attributes and
 * keeps three child lists of Text, Private and FCDA wrappers. Objects are made through
 * CreateAndAddToList. It builds the attribute definitions and runs the constructor, which
 * registers the object with its parent through AddChild. It then places the object in the caller's
 * list relative to a reference, and only after that loads the three child lists from the XML node.
 * LoadAndCreateList declares a list on the parent under the DataSet element name before filling
 * it, and Duplicate later fetches that same list through GetList.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System;
namespace SclMng.Core
{
    
    public class DataSet : SclElement
    {
        /// <summary>
        /// These three lists are null until CreateAndAddToList assigns them after the constructor
        /// has run, so the Add, Remove and Get members below rely on objects made through that
        /// method.
        /// </summary>
        List<SclElement> Texts;
        List<SclElement> Privates;
        List<SclElement> FCDAs;

        public override void OnCreated(
            SclElementMng sclMng,
            SclElement parent = null,
            XElement xelement = null)
        {
            
        }
        /// <summary>
        /// Builds the reference right to left by inserting each part at index 0: the name, then
        /// sep, then the logical node part, the LD/LN separator, the LDevice inst and finally the
        /// IED name. For example, IED name IED1, LDevice inst LD0, a parent LN with prefix P,
        /// lnClass XCBR and inst 1, and name DS1 give IED1, LD0, the LD/LN separator, PXCBR1, sep
        /// and DS1 in that order.
        /// </summary>
        private string GetDsRefSep(char sep)
        {
            StringBuilder dsRef = new StringBuilder(SclAname);
            dsRef.Insert(0, sep);
            LDevice ld = null;
            SclElement elt = GetParent();
            IED ied;

            // An LN0 parent contributes only its lnClass. Any other parent is treated as an LN and
            // contributes inst, lnClass and prefix, each inserted at the front so they read prefix
            // first.
            if (elt is LN0)
            {
                LN0 ln0 = elt as LN0;
                dsRef.Insert(0, ln0.SclAlnClass);
                ld = (ln0).GetLDevice();
            }
            else
            {
                LN ln = elt as LN;
                dsRef.Insert(0, ln.SclAinst);
                dsRef.Insert(0, ln.SclAlnClass);
                dsRef.Insert(0, ln.SclAprefix);
                ld = ln.GetParent() as LDevice;
            }
            // Inserted after the logical node part so that it ends up between the LDevice inst and
            // the logical node text.
            dsRef.Insert(0, SclDef.IECRefLDLNSep);
            dsRef.Insert(0, ld.SclAinst);
            // The IED is reached through the chain LDevice, server, access point, IED.
            ied = (ld).GetServer().GetAccessPoint().GetIED();
            dsRef.Insert(0, ied.SclAname);
            return dsRef.ToString();
        }
        /// <summary>
        /// The two reference forms differ only in the separator placed between the logical node
        /// part and the DataSet name.
        /// </summary>
        public string GetDsRef()
        {
            return GetDsRefSep(SclDef.IECRefSep);
        }
        public string GetDsMMSRef()
        {
            return GetDsRefSep(SclDef.IECMMSRefSep);
        }
        public string GetValue()
        {
            return GetXElement().Value;
        }
        public void SetValue(string value)
        { 
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(),value);
        }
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
        public Text AddText(XElement node, Text reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        { 
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }
        /// <summary>
        /// Drops the wrapper from Texts first, then detaches the child through RemoveChild and
        /// returns its XElement result; RemovePrivate and RemoveFCDA follow the same order.
        /// </summary>
        public XElement RemoveText(Text text)
        {
            Texts.Remove(text);
            SclElement scl = this.GetParent();
            return this.RemoveChild(text);
        } 
        public Private AddPrivate(XElement node, Private reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }
        public XElement RemovePrivate(Private private0)
        {
            Privates.Remove(private0);
            SclElement scl = this.GetParent();
            return this.RemoveChild(private0);
        }
        public FCDA AddFCDA(XElement node, FCDA reference = null, SclPosition positionReference = SclPosition.After, SclElement referenceNoTyped = null)
        {
            return FCDA.CreateAndAddToList(this, node, FCDAs, true, reference, positionReference, null, referenceNoTyped);
        }
        public XElement RemoveFCDA(FCDA fCDA)
        {
            FCDAs.Remove(fCDA);
            SclElement scl = this.GetParent();
            return this.RemoveChild(fCDA);
        }
        /// <summary>
        /// Returns the Text only when exactly one is loaded; zero or several both give null.
        /// </summary>
        public Text GetText()
        {
            Text result = null;
            if (Texts.Count == 1)
            {
                result = Texts.First() as Text;
            }
            return result;
        }
        /// <summary>
        /// Builds a new read-only copy on each call, so later AddPrivate or RemovePrivate calls do
        /// not show in a collection already returned.
        /// </summary>
        public ReadOnlyCollection<Private> GetPrivates()
        {
            List<Private> result = new List<Private>();
            foreach (SclElement item in Privates)
                result.Add(item as Private);
            return result.AsReadOnly();
        }
        public ReadOnlyCollection<FCDA> GetFCDAs()
        {
            List<FCDA> result = new List<FCDA>();
            foreach (SclElement item in FCDAs)
                result.Add(item as FCDA);
            return result.AsReadOnly();
        }

        /// <summary>
        /// Returns null when there is no parent, when that parent has not declared a DataSet list,
        /// or when CreateAndAddToList returns null.
        /// </summary>
        public DataSet Duplicate(
            SclElement sclElement = null,
            DataSet reference = null,
            SclPosition positionReference = SclPosition.After)
        {
            DataSet result = null;
            // sclElement selects which list receives the copy and its parent.
            SclElement sclParent = (sclElement == null) ? GetParent() : sclElement;
            if (sclParent != null)
            {
                List<SclElement> list = sclParent.GetList(SclDef.SCL_E_DataSet);
                if (list != null)
                {
                    // The XElement copy constructor clones the whole subtree, so the duplicate's
                    // XML is independent of the original's.
                    XElement xElt = new XElement(GetXElement());
                    if (xElt != null)
                    {
                        // The copy is attached to the list's owner. Its list position follows
                        // reference and positionReference.
                        result = CreateAndAddToList(sclParent, xElt, list, true, reference, positionReference, null, null);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Hands reference, or referenceNoTyped when reference is null, to the base as the
        /// positioning element. It then registers the object with its parent through AddChild and
        /// runs OnCreated, which is empty here.
        /// </summary>
        public DataSet(
            SclElementMng sclMng,
            SclElement parent,
            XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false,
            DataSet reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(
                  sclMng,
                  parent,
                  xelement,
                  sclAttributeDefinition,
                  createXElement,
                  ((reference != null) ? reference : referenceNoTyped),
                  positionReference)
        {
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// Uses the parent's manager, falling back to elementMng only when parent is null; with
        /// neither, the result is null. When reference is found in dataSets, After inserts just
        /// past it and Before at its index. For example, with [A, B, C], reference B and After,
        /// IndexOf gives 1, index becomes 2 and the list becomes [A, B, X, C]. A reference missing
        /// from the list leaves it unchanged, though the object is still created and returned.
        /// </summary>
        public static DataSet CreateAndAddToList(
            SclElement parent, 
            XElement node, 
            List<SclElement> dataSets = null, 
            bool createXElement = false, 
            DataSet reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElementMng elementMng = null,
            SclElement referenceNoTyped = null)
        {
            DataSet result = null;
            SclElementMng sclMng = (parent != null) ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition sclDesc = null;
                List<SclAttributeDefinition> SclAttributes = new List<SclAttributeDefinition>();

                if (SclAttributes != null)
                {
                    // desc and name are declared in that order, each with the flag true. If either
                    // definition cannot be created, the method returns null before any DataSet is
                    // constructed.
                    sclDesc = SclAttributeDefinition.Create(SclDef.SCL_A_desc, true);
                    if (sclDesc != null)
                    {
                        SclAttributes.Add(sclDesc);
                    }
                    else
                    {
                        return null;
                    }

                    sclDesc = SclAttributeDefinition.Create(SclDef.SCL_A_name, true);
                    if (sclDesc != null)
                    {
                        SclAttributes.Add(sclDesc);
                    }
                    else
                    {
                        return null;
                    }
                    result = new DataSet(sclMng, parent, node, SclAttributes, createXElement, reference, positionReference, referenceNoTyped);
                    if (result != null)
                    {
                        if (dataSets != null)
                        {
                            if (reference != null)
                            {
                                int index = dataSets.IndexOf(reference);
                                if (index != -1)
                                {
                                    if (positionReference == SclPosition.After) index++;
                                    dataSets.Insert(index, result);
                                }
                            }
                            else
                            {
                                // Without a reference, After appends and Before puts the new
                                // object at the front; any other position adds it to no list.
                                if (positionReference == SclPosition.After)
                                    dataSets.Add(result);
                                else
                                {
                                    if (positionReference == SclPosition.Before)
                                        dataSets.Insert(0, result);
                                }
                            }
                        }
                        // Child lists are loaded only after placement, each from the children of
                        // node with result as their parent.
                        result.Texts = Text.LoadAndCreateList(node, result);
                        result.Privates = Private.LoadAndCreateList(node, result);
                        result.FCDAs = FCDA.LoadAndCreateList(node, result);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns null for a null parentElement. Otherwise it returns a list, possibly empty, that
        /// is declared on parentItem under the DataSet element name before any entry is created.
        /// </summary>
        public static List<SclElement> LoadAndCreateList(
                            XElement parentElement,
                            SclElement parentItem)
        {
            List<SclElement> lResult = null;
            if (parentElement != null)
            {
                // Only direct children in the SCL namespace with the DataSet element name match.
                IEnumerable<XElement> lDataSet = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_DataSet);
                
                lResult = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_DataSet, lResult);
                
                foreach (XElement lElt in lDataSet)
                {
                    // createXElement is false because these XML elements already exist in the
                    // loaded document.
                    DataSet.CreateAndAddToList(parentItem, lElt, lResult, false);
                }
            }
            return lResult;
        }
    }
}
