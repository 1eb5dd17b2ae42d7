/*
 * Holds the state and accessors of an SMV: the cbName, desc and ldInst attributes, its text value,
 * its parent as a ConnectedAP, and the Text, Private and Address child lists filled by
 * CreateAndAddToList. Each Add method delegates to the child type's CreateAndAddToList with this
 * object as parent. Each Remove method updates the matching list before calling RemoveChild.
 * GetText and GetAddress return a child only when exactly one exists, and Duplicate rebuilds a
 * full copy from cloned XML.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class SMV : SclElement
    {

        /// <summary>
        /// Left null until CreateAndAddToList assigns them, so the Add, Remove and Get methods
        /// depend on the object having been built through it.
        /// </summary>
        private List<SclElement> Texts = null;
        private List<SclElement> Privates = null;
        private List<SclElement> Addresss = null;

        public string GetValue()
        {
            // Includes text from all descendant elements, because XElement.Value concatenates
            // them.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAcbName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_cbName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_cbName, value);
            }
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

        public string SclAldInst
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_ldInst);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_ldInst, value);
            }
        }



        //Parent
        public ConnectedAP GetConnectedAP()
        {
            // Null when there is no parent or it is not a ConnectedAP.
            return GetParent() as ConnectedAP;
        }



        /// <summary>
        /// The child is created with createXElement true; a reference found in Texts picks the
        /// slot, otherwise After appends and Before inserts first.
        /// </summary>
        public Text AddText(XElement node, Text reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // The list is updated before RemoveChild, whose result is returned; a text absent from
            // Texts is still handed to RemoveChild.
            Texts.Remove(text);

            SclElement parent = GetParent();

            return RemoveChild(text);
        }
        
        public Private AddPrivate(XElement node, Private reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private @private)
        {
            Privates.Remove(@private);

            SclElement parent = GetParent();

            return RemoveChild(@private);
        }
        
        /// <summary>
        /// Same placement rules as AddText, applied to Addresss.
        /// </summary>
        public Address AddAddress(XElement node, Address reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return Address.CreateAndAddToList(this, node, Addresss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveAddress(Address address)
        {
            // List entry first, then detachment through RemoveChild; the returned XElement comes
            // from RemoveChild.
            Addresss.Remove(address);

            SclElement parent = GetParent();

            return RemoveChild(address);
        }
        


        // 0..1
        public Text GetText()
        {
            Text Text = null;
            // Zero entries or more than one both give null.
            if (Texts.Count == 1)
            {
                Text = Texts.First() as Text;
            }
            return Text;
        }

        public ReadOnlyCollection<Private> GetPrivates()
        {
            // Copies into a new list each call, so the result does not follow later changes;
            // non-Private entries become null through the as cast.
            List<Private> Privates = new List<Private>();
            foreach (SclElement Private in this.Privates)
            {
                Privates.Add(Private as Private);
            }
            return Privates.AsReadOnly();
        }

        // 0..1
        public Address GetAddress()
        {
            Address Address = null;
            // Returns the Address only when the list holds exactly one; otherwise null.
            if (Addresss.Count == 1)
            {
                Address = Addresss.First() as Address;
            }
            return Address;
        }

        /// <summary>
        /// The clone is listed in sclElement's SMV list when given and is created under
        /// it.
        /// </summary>
        public SMV Duplicate(SclElement sclElement= null, SMV reference= null, SclPosition positionReference= SclPosition.After)
        {
            SMV SMV = null;

            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Uses the element name that LoadAndCreateList declared; no list means no copy and
                // a null result.
                List<SclElement> sMVs = parent.GetList(SclDef.SCL_E_SMV);
                if (sMVs != null)
                {
                    // Deep copy through the XElement copy constructor, including all attributes
                    // and child elements.
                    XElement node = new XElement(GetXElement());
                    if (node != null)
                    {
                        SMV = CreateAndAddToList(parent, node, sMVs, true, reference, positionReference, null, null);
                    }
                }
            }

            return SMV;
        }

    }
}
