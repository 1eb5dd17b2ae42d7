/*
 * Base diagram node for PSL logic symbols: it holds a symbol type, a status bit set, an address
 * and an array index, and keeps its ports as the node's anchor points so links attach by port
 * index. SaveTo and LoadFrom persist type, status, address and index in one fixed order, and
 * loading rebuilds column and row from the address. The remaining methods walk the node's links:
 * collecting every transitively linked component, rerouting their links together, finding the link
 * or symbol on a given port, and locating a composite or flip-flop reached through neighbouring
 * symbols.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MindFusion.Diagramming;
using System.IO;
using PSLLib;
using System.Drawing.Drawing2D;
using MindFusion.Drawing;
using System.Windows.Forms;

namespace PSLLib.Symbols
{
    public class CPSLSymbolComponent : CODSymbolComponent
    {

        //! ctor.
        public CPSLSymbolComponent(Diagram diag) : base(diag)
        {
            // A new symbol starts with an unknown type and not created; LoadFrom later sets
            // m_created, so a loaded symbol counts as already created.
            m_type = IOSYMBOL.IOSYMBOLID_UNKNOWN;
            m_created = false;
            m_status = SYMSTATUS.SYMSTATUS_UNINITIALIZED;

            Visible = true;
            // With a transparent fill and outline, the node's default shape shows nothing; derived
            // symbols paint their own look.
            Brush = new SolidBrush(Common.TransparentColor);
            Pen = new Pen(Common.TransparentColor);
            AnchorPattern = new AnchorPattern();
            // The anchor pattern shares the m_setPorts collection, so ports added with InsertPort
            // become the anchors links attach to, and a link's anchor index is the same index
            // GetPort takes.
            AnchorPattern.Points = m_setPorts;
            // Tag points back to the node itself; code elsewhere finds symbols by casting Tag, as
            // FindConnectedComposite does.
            Tag = this;
        }
        //! Store all information to a file.
        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
            // After the base data the fields follow in a fixed order and width: type as one byte,
            // status as Int32, address as a string, index as Int32. LoadFrom must read them back
            // in exactly this order.
            writer.Write((Byte)m_type);
            writer.Write((Int32)this.m_status);
            writer.Write(this.m_address);
            writer.Write(this.m_index);
        }
        //! Get all stored information from a file.
        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);

            // base class
            m_type = (IOSYMBOL)reader.ReadByte();
            m_status = (SYMSTATUS)reader.ReadInt32();
            this.m_address = reader.ReadString();
            m_index = reader.ReadInt32();
            // Marking a loaded symbol as created lets a guarded Create, such as CPSLTimer.Create,
            // return early instead of appending its ports a second time.
            m_created = true;

            // The base load restores the anchor pattern, so the port list is pointed at its points
            // again to keep ports and anchors as one collection.
            this.m_setPorts = AnchorPattern.Points;
            // Column and row are not saved; they are derived from the stored address.
            Column = Common.GetColumn(m_address);
            Row = Common.GetRow(m_address);

            this.Tag = this;
        }
        //! Set status information.
        public void SetStatus(SYMSTATUS flag, bool setBit = true)
        {
            SYMSTATUS val;
            // Example: with DEFINED set, SetStatus(ACTIVE) gives DEFINED|ACTIVE, and
            // SetStatus(ACTIVE, false) clears only the ACTIVE bit. The result goes through the
            // virtual SetStatusFlags, so a subclass can filter it.
            if (setBit) val = this.m_status | flag;
            else val = this.m_status & ~flag;
            this.SetStatusFlags(val);
        }
        //! Set status information.
        public virtual void SetStatusFlags(SYMSTATUS flags)
        {
            m_status = flags;
        }
        //! Get status information.
        public bool GetStatus(SYMSTATUS flag)
        {
            // True if any bit of flag is set, so a mask of several flags tests for at least one of
            // them.
            return (this.m_status & flag) != 0;
        }
        //! Set array index information.
        public void SetIndex(Int32 index)
        {
            this.m_index = index;
            // A non-negative index sets DEFINED; a negative one clears DEFINED and ACTIVE.
            // Example: SetIndex(3) sets DEFINED and leaves ACTIVE as it was, while SetIndex(-1)
            // clears both.
            this.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, (index >= 0));
            if (index < 0) this.SetStatus(SYMSTATUS.SYMSTATUS_ACTIVE, false);
        }
        //! Get array index information.
        public Int32 GetIndex()
        {
            return this.m_index;
        }
        //! Insert a port.
        public bool InsertPort(Int32 pos, CPSLPort pPort)
        {
            // Any out-of-range position, including -1, appends the port. Otherwise the port goes
            // in before the one at pos, and every later port moves up one index.
            if (pos < 0 || pos >= m_setPorts.Count) m_setPorts.Add(pPort);
            else m_setPorts.Insert(pos, pPort);
            // The caption is refreshed after each insertion, but the base UpdateCaption is empty,
            // so only an override changes mCaption.
            UpdateCaption();
            return true;
        }
        //! Get caption.
        public string GetCaption()
        {
            // The caption is recomputed before it is returned; without an override this returns
            // mCaption as it stands, which starts out empty.
            UpdateCaption();
            return mCaption;
        }
        //! Update caption.
        public virtual void UpdateCaption()
        {

        }
        //! Refresh all links.
        public void RefreshLinks()
        {
            // Gathers every component reachable through links, plus this node, and collects each
            // of their links once through the hash set. The parent diagram then reroutes all of
            // those links together.
            CODComponentSet setAll = new CODComponentSet();
            this.GetAllDependents(setAll);
            setAll.Add(this);
            HashSet<DiagramLink> setLinks = new HashSet<DiagramLink>();
            foreach (DiagramNode node in setAll)
            {
                foreach (DiagramLink link in node.GetAllLinks()) setLinks.Add(link);
            }
            DiagramLinkCollection setLinksCollection = new DiagramLinkCollection();
            foreach (DiagramLink link in setLinks) setLinksCollection.Add(link);
            // A node with no parent diagram reroutes nothing.
            if (Parent != null) 
                Parent.RouteAllLinks(setLinksCollection);
        }
        //! Get number of ports.
        public Int32 GetNumPorts()
        {
            return m_setPorts.Count;
        }
        //! Get number of input ports.
        public Int32 GetNumInputPorts()
        {
            Int32 result = 0;
            for (Int32 i = 0; i < GetNumPorts(); ++i)
            {
                // Any port not flagged as an output counts as an input.
                if (GetPort(i).IsOutputPort == false) ++result;
            }
            return result;
        }
        //! Get number of output ports.
        internal Int32 GetOutputNumPorts()
        {
            Int32 result = 0;
            for (Int32 i = 0; i < GetNumPorts(); ++i)
            {
                if (GetPort(i).IsOutputPort == true) ++result;
            }
            return result;
        }
        //! Get output port index.
        internal Int32 GetOutputPortIdx()
        {
            for (Int32 i = 0; i < GetNumPorts(); ++i)
            {
                // Gives the index of the first output port, or -1 when there is no output port.
                if (GetPort(i).IsOutputPort == true) return i;
            }
            return -1;
        }
        //! Get a port with given index.
        public CPSLPort GetPort(Int32 idx)
        {
            // An out-of-range index yields null instead of throwing.
            if (idx < 0 || idx >= m_setPorts.Count) return null;
            return (CPSLPort)m_setPorts[idx];
        }
        //! Get symbol connected to the port with given index.
        public bool GetConnectedSymbolComponent(Int32 portNum, out CPSLLinkComponent pLink, out CPSLSymbolComponent pOtherSym)
        {
            CPSLPort pPort = this.GetPort(portNum);
            pLink = null;
            pOtherSym = null;

            // Returns the first link whose end at this node sits on anchor portNum, together with
            // the node at that link's other end. If no link uses that port, including when portNum
            // is out of range, it returns false with both outputs null.
            foreach (DiagramLink link in GetAllLinks())
            {
                if (link.Origin == this && link.OriginAnchor == portNum)
                {
                    pOtherSym = (CPSLSymbolComponent)(object)link.Destination;
                    pLink = (CPSLLinkComponent)(object)link;
                    return true;
                }

                if (link.Destination == this && link.DestinationAnchor == portNum)
                {
                    pOtherSym = (CPSLSymbolComponent)(object)link.Origin;
                    pLink = (CPSLLinkComponent)(object)link;
                    return true;
                }
            }
            return false;
        }
        //! Find connected composite (if Composite is connected).
        public CPSLComposite FindConnectedComposite()
        {
            // A composite answers for itself. Otherwise the first composite found among all
            // transitively linked components is returned, in the set's enumeration order, or null
            // if there is none.
            if (this is CPSLComposite) return this as CPSLComposite;

            CODComponentSet setAll = new CODComponentSet();
            this.GetAllDependents(setAll);
            foreach (DiagramNode component in setAll)
            {
                CPSLComposite comp = component.Tag as CPSLComposite;
                if (comp != null) return comp;
            }
            return null;
        }
        //! Find connected flipflop.
        public CPSLFlipFlop FindOutputConnectedFlipFlop(out DiagramLink l)
        {
            l = null;
            var diag = this.Parent;
            foreach (var link in GetAllLinks())
            {                 
                // Takes the node at the far end of each link from this node.
                var connected = (this == link.Origin) ? link.Destination : link.Origin;

                var outNode = connected as CPSLSymbol;
                if (outNode != null)
                {
                    // For a plain symbol neighbour, searches the whole diagram for the first
                    // flip-flop that has a symbol connected at the neighbour's address.
                    var ff = diag.Nodes.Where(
                        x => (x as CPSLFlipFlop) != null &&
                        (x as CPSLFlipFlop).GetConnectedSymbol(outNode.GetAddress()) != null)
                        .Cast<CPSLFlipFlop>().FirstOrDefault();

                    if (ff != null)
                    {
                        // If the flip-flop found this way is not directly linked to this node, the
                        // search ends with null, and the remaining links are not tried.
                        if (ff.IsLinkedTo(this) == false) return null;
                        l = link;
                        return ff;
                    }
                }

                var comp = connected as CPSLComposite_1N;
                if (comp != null)
                {
                    CPSLSymbol outSym;
                    // For a 1:N composite neighbour, the symbol checked is its output symbol, or
                    // its first input component when the composite is swapped.
                    if (comp.IsSwapped == false) outSym = comp.GetOutputSymbol() as CPSLSymbol;
                    else outSym = comp.GetInputComponent(0) as CPSLSymbol;

                    if (outSym != null)
                    {
                        var ff = diag.Nodes.Where(
                          x => (x as CPSLFlipFlop) != null &&
                          (x as CPSLFlipFlop).GetConnectedSymbol(outSym.GetAddress()) != null)
                          .Cast<CPSLFlipFlop>().FirstOrDefault();

                        if (ff != null)
                        {
                            if (ff.IsLinkedTo(this) == false) return null;
                            l = link;
                            return ff;
                        }
                    }
                }
            }
            return null;
        }
        //! Get all connections.
        private void GetAllConnections(CODConnectionSet setConnections)
        {
            foreach (CODConnection connTemp in setConnections)
            {
                if (connTemp.GetSource() != this)
                {
                    this.GetAllConnections((CODConnectionSet)connTemp.GetSource().GetAllLinks());
                }

                if (connTemp.GetTarget() != this)
                {
                    GetAllConnections((CODConnectionSet)connTemp.GetTarget().GetAllLinks());
                }
            }
        }
        //! Get number of child symbols
        protected Int32 GetChildCount()
        {
            return this.Container.Children.Count;
        }
        //! Get child symbol by a given index.
        protected DiagramNode GetChild(Int32 idx)
        {
            // This range check works like GetPort: it returns null outside 0 to count-1, where the
            // count is that of the Container's children.
            if (idx < 0 || idx >= GetChildCount()) return null;
            return Container.Children[idx];
        }
        //! Get component that's dependent on a connection (foreign component).
        public CODComponent GetDependentPortOnConnection(CODConnection pConnection)
        {
            var pSource = pConnection.GetSource();
            var pTarget = pConnection.GetTarget();

            // Returns the other end of the connection when this node is one of its ends, and null
            // when it is neither end.
            if (pSource != null && pSource == this) return (CODComponent)pTarget;
            else if (pTarget != null && pTarget == this) return (CODComponent)pSource;
            return null;
        }
        //! Get all dependent components.
        public void GetAllDependents(CODComponentSet pDependentSet)
        {
            foreach (DiagramLink link in GetAllLinks())
            {
                // Takes the end of the link that is not this node; a link with this node at both
                // ends yields this node.
                var component = link.Origin != this ? link.Origin : link.Destination;
                // The set also serves as the visited list. Each component is added before the walk
                // recurses into it, so cycles stop and each component appears once. Because a
                // neighbour's walk leads back, the start node itself ends up in the set whenever
                // it has a link.
                if (!pDependentSet.Contains(component))
                {
                    pDependentSet.Add(component);
                    // CODComponent nodes continue the walk through their own method, and other
                    // symbol components continue through this one.
                    CODComponent comp = component as CODComponent;
                    if (comp != null) comp.GetAllDependents(pDependentSet);
                    else
                    {
                        CPSLSymbolComponent symComp = component as CPSLSymbolComponent;
                        if (symComp != null) symComp.GetAllDependents(pDependentSet);
                    }
                }
            }
        }
        //! Check if this component is directly linked to a given symbol.
        public bool IsLinkedTo(CPSLSymbolComponent symbol)
        {
            foreach (DiagramLink link in GetAllLinks())
            {
                // A link in either direction counts as a direct link.
                if ((link.Origin == this && link.Destination == symbol) ||
                    (link.Origin == symbol && link.Destination == this))
                    return true;
            }
            return false;
        }
        //! Get symbol ID.
        public IOSYMBOL Type()
        {
            return m_type;
        }
        //! Get connected input id
        internal int GetConnectedInput(string address)
        {
            foreach (var link in GetAllLinks())
            {
                // Finds a link to an input symbol at the given address and returns the anchor
                // index at the opposite end of that link. It returns -1 if no such link exists.
                var dest = link.Destination as CPSLSymbol;
                if (dest != null && dest.GetAddress() == address && dest.IsInputSymbol())
                    return link.OriginAnchor;
                var origin = link.Origin as CPSLSymbol;
                if (origin != null && origin.GetAddress() == address && origin.IsInputSymbol())
                    return link.DestinationAnchor;
            }
            return -1;
        }

        //! Symbol attributes.
        protected IOSYMBOL m_type;
        /// <summary>
        /// Guards one-time setup; it is set by LoadFrom and by subclass Create methods.
        /// </summary>
        protected bool m_created;

        //! Label attributes.
        internal string mCaption = "";

        //! Port attributes.
        protected AnchorPointCollection m_setPorts = new AnchorPointCollection();
    }

}
