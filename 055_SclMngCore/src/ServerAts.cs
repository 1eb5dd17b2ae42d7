/*
 * Holds the state and accessors of a ServerAt: its apName and desc attributes, its text value, its
 * parent as an AccessPoint, and the Text and Private child lists filled by CreateAndAddToList. Add
 * methods delegate to the child types' CreateAndAddToList with this object as parent, and Remove
 * methods update the list and then call RemoveChild. Duplicate clones the XML and rebuilds a full
 * object from it.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Core
{
    public partial class ServerAt : SclElement
    {

        /// <summary>
        /// Null until CreateAndAddToList assigns them; the Add, Remove and Get methods use them
        /// directly.
        /// </summary>
        private List<SclElement> Texts = null;
        private List<SclElement> Privates = null;

        public string GetValue()
        {
            // XElement.Value includes text from all descendants.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        public string SclAapName
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_apName);
            }
            set
            {
                SetAttribute(SclDef.SCL_A_apName, value);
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



        //Parent
        public AccessPoint GetAccessPoint()
        {
            // Null when there is no parent or it is not an AccessPoint.
            return GetParent() as AccessPoint;
        }



        /// <summary>
        /// Creates the child with createXElement true; a reference found in Texts sets the slot,
        /// otherwise After appends and Before inserts first.
        /// </summary>
        public Text AddText(XElement node, Text reference= null, SclPosition positionReference= SclPosition.After, SclElement referenceNoTyped= null)
        {
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // The list changes first, then RemoveChild detaches the child and its result is
            // returned.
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
        


        // 0..1
        public Text GetText()
        {
            Text Text = null;
            // Returns a Text only when exactly one exists; zero or several give null.
            if (Texts.Count == 1)
            {
                Text = Texts.First() as Text;
            }
            return Text;
        }

        public ReadOnlyCollection<Private> GetPrivates()
        {
            // A new list on each call, so the result is a snapshot; entries that are not Private
            // become null through the as cast.
            List<Private> Privates = new List<Private>();
            foreach (SclElement Private in this.Privates)
            {
                Privates.Add(Private as Private);
            }
            return Privates.AsReadOnly();
        }

        /// <summary>
        /// Listed in and created under sclElement when given, else GetParent().
        /// </summary>
        public ServerAt Duplicate(SclElement sclElement= null, ServerAt reference= null, SclPosition positionReference= SclPosition.After)
        {
            ServerAt ServerAt = null;

            SclElement parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Found by the element name that LoadAndCreateList declared; without that list no
                // copy is made and null is returned.
                List<SclElement> serverAts = parent.GetList(SclDef.SCL_E_ServerAt);
                if (serverAts != null)
                {
                    // The copy constructor deep-copies the XML, so the new ServerAt and its
                    // children share no nodes with this one.
                    XElement node = new XElement(GetXElement());
                    if (node != null)
                    {
                        ServerAt = CreateAndAddToList(parent, node, serverAts, true, reference, positionReference, null, null);
                    }
                }
            }

            return ServerAt;
        }

    }
}
