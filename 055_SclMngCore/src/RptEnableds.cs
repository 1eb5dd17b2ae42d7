/*
 * Holds the state and accessors of an RptEnabled: the desc and max attributes, the text value, and
 * three child lists filled by CreateAndAddToList. The Add methods create children through each
 * child type's own CreateAndAddToList with this object as parent. The Remove methods drop a child
 * from its list and then detach it through RemoveChild. The Get methods return views of the lists,
 * and Duplicate deep-copies the XML and rebuilds a new object from it.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class RptEnabled : SclElement
    {

        /// <summary>
        /// Assigned by CreateAndAddToList after construction; the Add, Remove and Get methods need
        /// that to have happened, since they use these lists directly.
        /// </summary>
        private List<SclElement> Texts = null;
        private List<SclElement> Privates = null;
        private List<SclElement> ClientLNs = null;

        /// <summary>
        /// XElement.Value concatenates all descendant text, so text inside child elements such as
        /// Text is included.
        /// </summary>
        public string GetValue()
        {
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // Writes go through SclOperation.EChange with this element's change-set value and
            // number rather than assigning the XElement value directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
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

        public string SclAmax
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_max);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_max, value);
            }
        }

        /// <summary>
        /// Null when there is no parent or the parent is not a ReportControl.
        /// </summary>
        public ReportControl GetReportControl()
        {
            return GetParent() as ReportControl;
        }



        /// <summary>
        /// Passes true for createXElement, whereas loading from existing XML leaves it false; a
        /// reference found in Texts fixes the slot, otherwise After appends and Before puts the
        /// text first.
        /// </summary>
        public Text AddText(XElement node, Text reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// The list entry goes first, then RemoveChild detaches the child and its result is
        /// returned; a text not in Texts leaves the list unchanged but still reaches RemoveChild.
        /// </summary>
        public XElement RemoveText(Text text)
        {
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
        
        public ClientLN AddClientLN(XElement node, ClientLN reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return ClientLN.CreateAndAddToList(this, node, ClientLNs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveClientLN(ClientLN clientLN)
        {
            ClientLNs.Remove(clientLN);

            SclElement parent = GetParent();

            return RemoveChild(clientLN);
        }
        


        // 0..1
        public Text GetText()
        {
            Text Text = null;
            // With zero entries, or with two or more, null is returned rather than the first one.
            if (Texts.Count == 1)
            {
                Text = Texts.First() as Text;
            }
            return Text;
        }

        public ReadOnlyCollection<Private> GetPrivates()
        {
            // A fresh list is built on each call, so the read-only result is a snapshot that later
            // Add or Remove calls do not change; an entry that is not a Private becomes null
            // through the as cast.
            List<Private> Privates = new List<Private>();
            foreach (SclElement Private in this.Privates)
            {
                Privates.Add(Private as Private);
            }
            return Privates.AsReadOnly();
        }

        public ReadOnlyCollection<ClientLN> GetClientLNs()
        {
            List<ClientLN> ClientLNs = new List<ClientLN>();
            foreach (SclElement ClientLN in this.ClientLNs)
            {
                ClientLNs.Add(ClientLN as ClientLN);
            }
            return ClientLNs.AsReadOnly();
        }

        /// <summary>
        /// The copy is listed and created under sclElement when given, else under GetParent().
        /// </summary>
        public RptEnabled Duplicate(SclElement sclElement= null, RptEnabled reference= null, SclPosition positionReference= SclPosition.After)
        {
            RptEnabled rptEnabled = null;

            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Looked up by the same element name that LoadAndCreateList passes to
                // DeclareElement; if the parent has no such list, no copy is made and null is
                // returned.
                List<SclElement> rptEnableds = parent.GetList(SclDef.SCL_E_RptEnabled);
                if (rptEnableds != null)
                {
                    // The XElement copy constructor makes a deep copy, so the clone carries every
                    // attribute and child element without sharing nodes with the source.
                    XElement node = new XElement(GetXElement());
                    if (node != null)
                    {
                        rptEnabled = CreateAndAddToList(parent, node, rptEnableds, true, reference, positionReference, null, null);
                    }
                }
            }

            return rptEnabled;
        }

    }
}
