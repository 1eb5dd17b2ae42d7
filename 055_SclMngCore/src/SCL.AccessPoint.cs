/*
 * Wraps one AccessPoint element of an SCL document, holding a typed list per child kind beside the
 * XML and giving typed access to its attributes. Instances come from the static
 * CreateAndAddToList, which builds the attribute definitions, runs the constructor, places the
 * item in the caller's list and then loads every child list from the XML node; LoadAndCreateList
 * does this for each AccessPoint under a parent element. BuildExtension later links the access
 * point to the matching ConnectedAP of the communication section. SetName relies on that link and
 * on the parent IED's name to keep ConnectedAP and ClientLN references in step with a rename.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using static SclMng.Core.SclAttributeDefinition;

namespace SclMng.Core
{
    /// <summary>
    /// SCL.AccessPoint -> SclElement
    /// </summary>
    public class AccessPoint : SclElement
    {
        // Children item
        private List<SclElement> Texts;
        /// <summary>
        /// Each child list is assigned in CreateAndAddToList only after the constructor and
        /// OnCreated have run, so none of them is set while those execute; the Add, Remove and Get
        /// methods below all work on these lists.
        /// </summary>
        private List<SclElement> Privates;
        // Server or ServerAt or Either
        private List<SclElement> Servers;
        private List<SclElement> ServerAts;
        private List<SclElement> Servicess;
        private List<SclElement> GOOSESecuritys;
        private List<SclElement> SMVSecuritys;
        /// <summary>
        /// Set by BuildExtension to the first ConnectedAP whose iedName and apName match this
        /// access point, and reset to null in OnCreated, so it stays null until BuildExtension
        /// finds a match.
        /// </summary>
        private ConnectedAP LinkedConnectedAP;

        /// <summary>
        /// GetConnectedAP
        /// </summary>
        /// <returns></returns>
        public ConnectedAP GetConnectedAP()
        {
            // Null before BuildExtension has run or when no ConnectedAP matched, which is why
            // SetName checks the result before using it.
            return LinkedConnectedAP;
        }

        /// <summary>
        /// OnCreated
        /// </summary>
        /// <param name="sclMng"></param>
        /// <param name="parent"></param>
        /// <param name="xelement"></param>
        public override void OnCreated(SclElementMng sclMng, SclElement parent = null, XElement xelement = null)
        {
            // Retrieve link object
            LinkedConnectedAP = null;
        }

        /// <summary>
        /// BuildExtension
        /// </summary>
        public override void BuildExtension()
        {
            // Link to the ConnectedAP of the communication section
            try
            {
                // Walks every ConnectedAP below the Communication element of the root SCL; any
                // exception raised while walking or linking is caught and ignored, so
                // base.BuildExtension below still runs and the link may stay unset.
                foreach (ConnectedAP connectedAP in GetRoot().GetSCL().GetCommunication().GetSclElemDescendants(SclDef.SCL_E_ConnectedAP))
                {
                    // Both names must be equal, compared as exact case-sensitive strings: for
                    // access point S1 under IED IED1, only a ConnectedAP with iedName IED1 and
                    // apName S1 qualifies, and a ConnectedAP S1 belonging to IED2 is passed over.
                    if (connectedAP.SclAiedName == GetIED().SclAname && connectedAP.SclAapName == SclAname)
                    {
                        // The first match wins; the break below ends the search, so a later
                        // ConnectedAP with the same names is never linked.
                        LinkedConnectedAP = connectedAP;
                        // Add or update link and reverse link
                        AddOrUpdateLinkAndReverse(LinkedConnectedAP);
                        // Stop search
                        break;
                    }
                }
            }
            catch (Exception e)
            {
            }

            // Extension build
            base.BuildExtension();
        }

        /// <summary>
        /// AddServerAt
        /// </summary>
        /// <param name="ap1"></param>
        public void AddServerAt(AccessPoint ap1)
        {
            // GetServer returns a Server only when exactly one exists, so with zero or several
            // Server children nothing is removed here.
            Server server = GetServer();
            if (server != null)
            {
                RemoveServer(server);
            }

            // The new ServerAt carries just an apName attribute holding ap1's current name; a
            // later SetName on ap1 does not touch this attribute, because SetName only updates the
            // ConnectedAP and ClientLN entries.
            XElement xl = new XElement(SclDef.ns_scl + SclDef.SCL_E_ServerAt,
                        new XAttribute(SclDef.SCL_A_apName, ap1.SclAname));

            // Any ServerAt already present is kept, so a second call leaves two ServerAt children,
            // after which GetServerAt returns null.
            AddServerAt(xl);
        }

        /// <summary>
        /// SetName
        /// </summary>
        /// <param name="name"></param>
        public void SetName(string name)
        {
            // A null or empty name is ignored entirely, leaving the name, the ConnectedAP and
            // every ClientLN unchanged.
            if (string.IsNullOrEmpty(name) == false)
            {
                // The old name has to be captured before the attribute is overwritten, because the
                // ClientLN loop below matches on it.
                var oldName = SclAname;
                SclAname = name;
                // Keeps the linked ConnectedAP's apName equal to the new name so the pair still
                // matches by name; when BuildExtension made no link, no ConnectedAP is touched.
                var cap = GetConnectedAP();
                if(cap != null)
                {
                    cap.SclAapName = name;
                }
                // Searches the whole SCL, not only this IED, and rewrites just the ClientLN
                // entries whose iedName is this access point's IED and whose apRef is the old
                // name: renaming S1 to S2 in IED1 turns apRef S1 into S2 for iedName IED1 but
                // leaves an apRef S1 with iedName IED2 alone.
                foreach (ClientLN clientLN in GetRoot().GetSCL().GetSclElemDescendants(SclDef.SCL_E_ClientLN))
                {
                    if(clientLN.SclAiedName == GetIED().SclAname && clientLN.SclAapRef == oldName)
                    {
                        clientLN.SclAapRef = SclAname;
                    }
                }
            }
        }


        public string GetValue()
        {
            // XElement.Value joins the text of this element and of all its descendants.
            return GetXElement().Value;
        }

        public void SetValue(string s)
        {
            // The text change is passed to SclOperation.EChange together with this element's
            // change-set values instead of being written to Element directly.
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        // Attribute SclAclock
        public string SclAclock
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_clock);
            }

            set { SetAttribute(SclDef.SCL_A_clock, value); }
        }

        // Attribute SclAdesc
        public string SclAdesc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_desc);
            }

            set { SetAttribute(SclDef.SCL_A_desc, value); }
        }

        // Attribute SclAkdc
        public string SclAkdc
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_kdc);
            }

            set { SetAttribute(SclDef.SCL_A_kdc, value); }
        }

        // Attribute SclAname
        public string SclAname
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_name);
            }

            // This name is the key that BuildExtension and SetName match on; assigning it here
            // only rewrites the attribute, without the ConnectedAP and ClientLN updates that
            // SetName performs.
            set { SetAttribute(SclDef.SCL_A_name, value); }
        }

        // Attribute SclArouter
        public string SclArouter
        {
            get
            {
                return GetAttribute(SclDef.SCL_A_router);
            }

            set { SetAttribute(SclDef.SCL_A_router, value); }
        }

        /// <summary>
        /// GetIED
        /// </summary>
        /// <returns></returns>
        public IED GetIED()
        {
            // Null when there is no parent or the parent is not an IED; BuildExtension and SetName
            // read this IED's name when matching.
            return GetParent() as IED;
        }

        // Child element Text
        public Text AddText(XElement node,
            Text reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            // Passing Texts records the new Text in the list GetText reads, and createXElement is
            // set to true for it.
            return Text.CreateAndAddToList(this, node, Texts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveText(Text text)
        {
            // The item leaves the typed list first, then RemoveChild is called and its XElement
            // result is returned; every Remove method below follows the same order.
            Texts.Remove(text);
            var parent = GetParent();
            return RemoveChild(text);
        }

        // Child element Private
        public Private AddPrivate(XElement node,
            Private reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return Private.CreateAndAddToList(this, node, Privates, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemovePrivate(Private private1)
        {
            Privates.Remove(private1);
            var parent = GetParent();
            return RemoveChild(private1);
        }

        // Child element Server
        public Server AddServer(XElement node,
            Server reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return Server.CreateAndAddToList(this, node, Servers, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveServer(Server server)
        {
            // AddServerAt(AccessPoint) calls this to drop the single Server before it adds a
            // ServerAt.
            Servers.Remove(server);
            var parent = GetParent();
            return RemoveChild(server);
        }

        // Child element ServerAt
        public ServerAt AddServerAt(XElement node,
            ServerAt reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            // Adding a ServerAt through this overload leaves any Server in place; only
            // AddServerAt(AccessPoint) removes one first.
            return ServerAt.CreateAndAddToList(this, node, ServerAts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveServerAt(ServerAt serverAt)
        {
            ServerAts.Remove(serverAt);
            var parent = GetParent();
            return RemoveChild(serverAt);
        }

        // Child element Services
        public Services AddServices(XElement node,
            Services reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return Services.CreateAndAddToList(this, node, Servicess, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveServices(Services services)
        {
            Servicess.Remove(services);
            var parent = GetParent();
            return RemoveChild(services);
        }

        // Child element GOOSESecurity
        public GOOSESecurity AddGOOSESecurity(XElement node,
            GOOSESecurity reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return GOOSESecurity.CreateAndAddToList(this, node, GOOSESecuritys, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGOOSESecurity(GOOSESecurity gOOSESecurity)
        {
            GOOSESecuritys.Remove(gOOSESecurity);
            var parent = GetParent();
            return RemoveChild(gOOSESecurity);
        }

        // Child element SMVSecurity
        public SMVSecurity AddSMVSecurity(XElement node,
            SMVSecurity reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null) {
            return SMVSecurity.CreateAndAddToList(this, node, SMVSecuritys, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSMVSecurity(SMVSecurity sMVSecurity)
        {
            SMVSecuritys.Remove(sMVSecurity);
            var parent = GetParent();
            return RemoveChild(sMVSecurity);
        }

        // Get child element Text
        public Text GetText()
        {
            Text result = null;
            // Answers only when exactly one Text exists; zero or several give null rather than an
            // arbitrary pick.
            if (Texts.Count == 1)
            {
                result = Texts.First() as Text;
            }
            return result;
        }
        
        // Get child element Private
        public ReadOnlyCollection<Private> GetPrivates() {
            // Builds a fresh read-only snapshot, so items added or removed afterwards are not
            // reflected, and an entry that is not a Private would appear as null through the as
            // cast.
            List<Private> lst = new List<Private>();
            foreach (var item in Privates)
            {
                lst.Add(item as Private);
            }
            return lst.AsReadOnly();
        }
        
        // Get child element Server
        public Server GetServer()
        {
            Server result = null;
            // Same single-item rule as GetText: null unless exactly one Server is present.
            if (Servers.Count == 1)
            {
                result = Servers.First() as Server;
            }
            return result;
        }

        // Get child element ServerAt
        public ServerAt GetServerAt()
        {
            ServerAt result = null;
            // Null unless exactly one ServerAt is present, which is also the case after
            // AddServerAt(AccessPoint) has been called twice.
            if (ServerAts.Count == 1)
            {
                result = ServerAts.First() as ServerAt;
            }
            return result;
        }

        // Get child element Services
        public Services GetServices()
        {
            Services result = null;
            if (Servicess.Count == 1)
            {
                result = Servicess.First() as Services;
            }
            return result;
        }
        
        // Get child element GOOSESecurity
        public ReadOnlyCollection<GOOSESecurity> GetGOOSESecuritys() {
            // Like GetPrivates, this returns a snapshot copied from the typed list at the time of
            // the call.
            List<GOOSESecurity> lst = new List<GOOSESecurity>();
            foreach (var item in GOOSESecuritys)
            {
                lst.Add(item as GOOSESecurity);
            }
            return lst.AsReadOnly();
        }
        
        // Get child element SMVSecurity
        public ReadOnlyCollection<SMVSecurity> GetSMVSecuritys() {
            List<SMVSecurity> lst = new List<SMVSecurity>();
            foreach (var item in SMVSecuritys)
            {
                lst.Add(item as SMVSecurity);
            }
            return lst.AsReadOnly();
        }
        
        /// <summary>
        /// Duplicate SCL.AccessPoint
        /// </summary>
        /// <param name="sclElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <returns></returns>
        public AccessPoint Duplicate(SclElement sclElement = null, AccessPoint reference = null, SclPosition positionReference = SclPosition.After)
        {
            AccessPoint accessPointCreated = null;
            // With no target given, the copy goes under this element's own parent and becomes a
            // sibling; passing another element places the copy there instead.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // Returns null when the target has no list under the AccessPoint element name, the
                // same name LoadAndCreateList passes to DeclareElement.
                var sclElemList = parent.GetList(SclDef.SCL_E_AccessPoint);
                if (sclElemList != null)
                {
                    // The XElement copy constructor copies attributes and the whole subtree, so
                    // the duplicate starts with the same name and children, and CreateAndAddToList
                    // rebuilds its child lists from that copy.
                    var node1 = new XElement(GetXElement());
                    if (node1 != null)
                    {
                        // The copy is attached under the element whose list receives the new
                        // item.
                        accessPointCreated = CreateAndAddToList(parent, node1, sclElemList, true, reference, positionReference);
                    }
                }
            }

            return accessPointCreated;
        }

        /// <summary>
        /// AccessPoint constructor, should only be called in SclElementMng.CreateAndAddSclElement
        /// </summary>
        /// <param name="sclMng"></param>
        /// <param name="parent"></param>
        /// <param name="xelement"></param>
        /// <param name="sclAttributeDefinition"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="referenceNoTyped"></param>
        public AccessPoint(SclElementMng sclMng, SclElement parent, 
            XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false, 
            AccessPoint reference = null,
            SclPosition positionReference = SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement, reference ?? referenceNoTyped, positionReference)
        {
            // The base constructor receives reference, or referenceNoTyped when reference is null;
            // afterwards the item is passed to the parent's AddChild with 0, and OnCreated runs
            // last, before any child list is loaded.
            if (parent != null)
            {
                GetParent().AddChild(this, 0);
            }
            OnCreated(sclMng, parent, xelement);
        }

        /// <summary>
        /// CreateAndAddToList
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="node"></param>
        /// <param name="accessPoints"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <param name="elementMng"></param>
        /// <param name="referenceNoTyped"></param>
        /// <returns></returns>
        public static AccessPoint CreateAndAddToList(SclElement parent,
        XElement node,
        List<SclElement> accessPoints = null,
        bool createXElement = false,
        AccessPoint reference = null,
        SclPosition positionReference = SclPosition.After,
        SclElementMng elementMng = null,
        SclElement referenceNoTyped = null)
        {
            AccessPoint item = null;
            // The manager comes from the parent when there is one, else from elementMng; with
            // neither, nothing is built and null is returned.
            var sclMng = parent != null ? parent.GetMng() : elementMng;
            if (sclMng != null)
            {
                SclAttributeDefinition attrDef = null;
                var attrDefLst = new List<SclAttributeDefinition>();
                if (attrDefLst != null) 
                {
                    // Definitions for clock, desc, kdc, name and router are built in order, one
                    // per attribute property above, and the constructor is reached only when every
                    // Create call returned non-null.
                    attrDef = Create(SclDef.SCL_A_clock, true, null);
                    if (attrDef != null)
                    {
                        attrDefLst.Add(attrDef);
                        attrDef = Create(SclDef.SCL_A_desc, true, null);
                        if (attrDef != null)
                        {
                            attrDefLst.Add(attrDef);
                            attrDef = Create(SclDef.SCL_A_kdc, true, null);
                            if (attrDef != null)
                            {
                                attrDefLst.Add(attrDef);
                                attrDef = Create(SclDef.SCL_A_name, true, null);
                                if (attrDef != null)
                                {
                                    attrDefLst.Add(attrDef);
                                    attrDef = Create(SclDef.SCL_A_router, true, null);
                                    if (attrDef != null)
                                    {
                                        attrDefLst.Add(attrDef);
                                        // The constructor already calls AddChild on the parent;
                                        // the steps below only decide where the item goes in the
                                        // caller's list.
                                        item = new AccessPoint(sclMng, parent, node,
                            attrDefLst, createXElement, reference, positionReference, referenceNoTyped);
                                        if (item != null)
                                        {
                                            if (accessPoints != null)
                                            {
                                                if (reference != null)
                                                {
                                                    // With a reference the item goes next to it: for a
                                                    // list A, B, C with reference B, After gives index 1
                                                    // + 1 = 2 and A, B, new, C, while Before gives A,
                                                    // new, B, C; a reference not found in the list
                                                    // leaves the constructed item out of the list.
                                                    var index = accessPoints.IndexOf(reference);
                                                    if (index != -1)
                                                    {
                                                        // before(0), after(1)
                                                        if (positionReference == SclPosition.After)
                                                        {
                                                            index++;
                                                        }
                                                        accessPoints.Insert(index, item);
                                                    }
                                                }
                                                else
                                                {
                                                    // Without a reference, After appends and Before puts
                                                    // the item first; any other position value leaves it
                                                    // out of the list.
                                                    if (positionReference == SclPosition.After)
                                                    {
                                                        accessPoints.Add(item);
                                                    }
                                                    else if (positionReference == SclPosition.Before)
                                                    {
                                                        accessPoints.Insert(0, item);
                                                    }
                                                }
                                            }

                                            // Child lists are loaded from node only once the item
                                            // is placed, so every child is created with the
                                            // finished item as its parent.
                                            item.Texts = Text.LoadAndCreateList(node, item);
                                            item.Privates = Private.LoadAndCreateList(node, item);
                                            item.Servers = Server.LoadAndCreateList(node, item);
                                            item.ServerAts = ServerAt.LoadAndCreateList(node, item);
                                            item.Servicess = Services.LoadAndCreateList(node, item);
                                            item.GOOSESecuritys = GOOSESecurity.LoadAndCreateList(node, item);
                                            item.SMVSecuritys = SMVSecurity.LoadAndCreateList(node, item);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return item;
        }

        /// <summary>
        /// CreateAccessPointList
        /// </summary>
        /// <param name="parentElement"></param>
        /// <param name="parentItem"></param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(
            XElement parentElement,
            SclElement parentItem)
        {
            // A null parentElement gives null rather than an empty list; otherwise the list is
            // declared to parentItem before it is filled, so the declared list is the same
            // instance that receives each AccessPoint, in document order.
            List<SclElement> accessPoints = null;
            if (parentElement != null)
            {
                IEnumerable<XElement> nodes = parentElement.Elements(SclDef.ns_scl + SclDef.SCL_E_AccessPoint);
                // Create or get list of (AccessPoint)
                accessPoints = new List<SclElement>();
                parentItem.DeclareElement(SclDef.SCL_E_AccessPoint, accessPoints, false, false);
                foreach (XElement node in nodes)
                {
                    CreateAndAddToList(parentItem, node, accessPoints);
                }
            }
            return accessPoints;
        }

    }
}
