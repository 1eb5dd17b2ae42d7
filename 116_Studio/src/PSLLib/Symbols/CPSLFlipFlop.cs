/*
 * A set/reset flip-flop symbol: a fixed-size box with S and R inputs on the left and two outputs
 * on the right. It is tied to the four-entry group of cell addresses in Common.mFlipFlopLogicMap
 * that starts at mFlipFlopIdx. Create adds the four ports, and CreateRelatedComponents then builds
 * one CPSLSymbol per group address from the document, links each one to a fixed anchor and
 * positions them with UpdateLayout. Update and ShowProperties later refresh those symbols from the
 * document through the same anchor-to-entry mapping. UpdateComplexLogic passes changes on to
 * composites that use the same addresses.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using System.IO;
using System.Collections.Generic;

using MindFusion.Geometry;
using MindFusion.Drawing;
using MindFusion.Diagramming;

using IEC103DotNetDriver.File.Iec103;

using Melrovex.Globalization;

using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
    public class CPSLFlipFlop : CPSLSymbolComponent
    {
        /// <summary>
        /// The node has a fixed size of 29 by 42. Create assigns NodeRectangle as its bounds.
        /// </summary>
        private static readonly int mHeight = 42;
        private static readonly int mWidth = 29;
        private static readonly Rectangle NodeRectangle = new Rectangle(0, 0, mWidth, mHeight);
        /// <summary>
        /// Port and label heights are fractions of the node height: S at 20%, R at 80%, and the two
        /// outputs at 20% and 50%.
        /// </summary>
        private static readonly float mInput1YPrc = 0.2f;
        private static readonly float mInput2YPrc = 0.8f;
        private static readonly float mOutput1YPrc = 0.2f;
        private static readonly float mOutput2YPrc = 0.5f;
        private Diagram mDiagram;
        /// <summary>
        /// Start of this flip-flop's group in Common.mFlipFlopLogicMap. Entries +0 and +1 feed the
        /// inputs, and +2 and +3 the outputs. The one-argument constructor leaves it at 0 until
        /// LoadFrom reads it.
        /// </summary>
        private int mFlipFlopIdx;
        public int GetFlipFlopIdx() { return mFlipFlopIdx; }
        #region Constructors/destructors
        public CPSLFlipFlop(Diagram diag)
            : base(diag)
        {
            m_index = -1;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            mDiagram = diag;
            Tag = this;
        }
        public CPSLFlipFlop(Diagram diag, int idx)
            : base(diag)
        {
            m_index = -1;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            mFlipFlopIdx = idx;
            mDiagram = diag;
            Tag = this;
        }
        #endregion
        #region Publics
        public bool Create()
        {
            // A second call does not add another set of ports.
            if (m_created)
                return true;
            Bounds = NodeRectangle;

            EnabledHandles = AdjustmentHandles.Move;
            // Port coordinates are percentages of the node. The insertion order gives anchors 0
            // and 1 to the outputs (20% and 50%) and anchors 2 and 3 to the inputs (20% and 80%),
            // which matches the anchor numbers used in CreateRelatedComponents and Update.
            var outPort1 = new CPSLPort(mDiagram, true) { X = 100, Y = 100 * mOutput1YPrc };
            InsertPort(-1, outPort1);
            outPort1 = new CPSLPort(mDiagram, true) { X = 100, Y = 100 * mOutput2YPrc };
            InsertPort(-1, outPort1);

            var inputPort1 = new CPSLPort(mDiagram, false) { X = 0, Y = 100 * mInput1YPrc }; // input no 1 => 20%
            InsertPort(-1, inputPort1);
            inputPort1 = new CPSLPort(mDiagram, false) { X = 0, Y = 100 * mInput2YPrc }; // input no 2 => 80%
            InsertPort(-1, inputPort1);

            m_created = true;
            return true;
        }
        public override void Draw(IGraphics graphics, RenderOptions options)
        {
            base.Draw(graphics, options);
            var bounds = GetBoundsToDraw();
            graphics.FillRectangle(Common.BackgroundBrush, bounds);
            graphics.DrawRectangle(Common.ForegroundPen, bounds);
            // The size of "R" is used to place all three labels.
            SizeF sizeText = graphics.MeasureString("R", Common.DefaultSymbolFont);
            var input1Point = new PointF(bounds.Left + 3, bounds.Top + bounds.Height * mInput1YPrc - sizeText.Height / 2);
            var input2Point = new PointF(bounds.Left + 3, bounds.Top + bounds.Height * mInput2YPrc - sizeText.Height / 2);
            // Q is centered between the two output heights. For a box 42 high, that is (0.2 + 0.5)
            // / 2 * 42 = 14.7 below the top, minus half the text height.
            var outputPoint = new PointF(bounds.Right - 3 - sizeText.Width, bounds.Top + bounds.Height * (mOutput1YPrc + mOutput2YPrc) / 2 - sizeText.Height / 2);

            graphics.DrawString("S", Common.DefaultSymbolFont, Common.ForegroundBrush, input1Point);
            graphics.DrawString("R", Common.DefaultSymbolFont, Common.ForegroundBrush, input2Point);
            graphics.DrawString("Q", Common.DefaultSymbolFont, Common.ForegroundBrush, outputPoint);
        }
        public void Update(string address)
        {
            var doc = mDiagram.Tag as IEC103PSLDocument;

            SettingsDocumentItem settingDocItem;
            if(!doc.GetItem(Common.GetColumn(address),Common.GetRow(address),out settingDocItem))
                return;

            int val = -1;
            var idx = settingDocItem.Tag as AIec103Setting;
            // Only the first selected value is examined. An empty value leaves val at -1, and
            // nothing is refreshed.
            if (idx.ValueByIndex.Count > 0)
            {
                int x = idx.ValueByIndex[0];
                var addr = idx.IndexStrings_AsPossibleLogicItems()[x];

                // Only group starts are tested, and a match on either of a group's first two
                // entries selects that group. For example, a first value whose cell address equals
                // map[5] gives val = 4.
                for (int i = 0; i < Common.mFlipFlopLogicMap.Count; i += 4)
                {
                    if (addr.CellAddress == Common.mFlipFlopLogicMap[i] || addr.CellAddress == Common.mFlipFlopLogicMap[i+1])
                    {
                        val = i;
                        break;
                    }
                }
            }


            if (val != -1)
            {
                CPSLSymbolComponent[] pConnectedSymbols = new CPSLSymbolComponent[4];
                CPSLLinkComponent pLink;
                // Anchors map to group offsets as port 2 to +0, port 3 to +1, port 0 to +3 and
                // port 1 to +2. This matches the links built in CreateRelatedComponents, so
                // pConnectedSymbols[i] pairs with mFlipFlopLogicMap[val + i].
                GetConnectedSymbolComponent(0, out pLink, out pConnectedSymbols[3]);
                GetConnectedSymbolComponent(1, out pLink, out pConnectedSymbols[2]);
                GetConnectedSymbolComponent(2, out pLink, out pConnectedSymbols[0]);
                GetConnectedSymbolComponent(3, out pLink, out pConnectedSymbols[1]);
                for (int i = 0; i < 4; i++)
                {
                    // Anchors with no link, or linked to something other than a CPSLSymbol, are
                    // skipped. A symbol whose map address has no document item keeps its current
                    // state.
                    if (pConnectedSymbols[i] != null)
                    {
                        var symbol = pConnectedSymbols[i] as CPSLSymbol;
                        if (symbol != null)
                        {
                            int col = Common.GetColumn(Common.mFlipFlopLogicMap[val + i]);
                            int rw = Common.GetRow(Common.mFlipFlopLogicMap[val + i]);

                            SettingsDocumentItem comp;
                            if (doc.GetItem(col, rw, out comp))
                            {
                                symbol.UpdateSymbol(comp);
                                symbol.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
                            }
                        }
                    }
                }
            }
        }
        public void ShowProperties()
        {
            // A read-only flip-flop cannot be edited: the user sees a message and nothing changes.
            if (GetStatus(SYMSTATUS.SYMSTATUS_READONLY) == true)
            {
                MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            PSLDocument pslData = ((PSLDocument)Parent.Tag);
            // Both constructors set Tag to this, so the cast yields this flip-flop unless Tag has
            // been replaced.
            CPSLFlipFlop flipFlopData = this.Tag as CPSLFlipFlop;
            if (flipFlopData != null)
            {
                SettingsDocumentItem setting;
                // If the edit is cancelled or no setting comes back, the attached symbols stay as
                // they are. Otherwise they are refreshed through Update.
                if (!pslData.EditItem(flipFlopData.Column, flipFlopData.Row, out setting, true))
                    return;
                if(setting == null)
                    return;

                Update(Common.FormatAddress(flipFlopData.Column, flipFlopData.Row));
            }
        }
        public override void SetStatusFlags(SYMSTATUS flags)
        {
            // SYMSTATUS_UPDATED is always cleared, so it is never stored through this method.
            flags &= ~SYMSTATUS.SYMSTATUS_UPDATED;
            if (m_status == flags)
                return;
            m_status = flags;
        }
        public override bool AcceptLink(CPSLSymbolComponent source)
        {
            return true;
        }
        public override bool CanBeLinkStartPoint()
        {
            // Once any link is attached, the node can be neither the start nor the end of a new
            // link. After CreateRelatedComponents has added its four links, this check refuses
            // further ones.
            return (GetAllLinks().Count == 0);
        }
        public override bool CanBeLinkEndPoint()
        {
            return (GetAllLinks().Count == 0);
        }
        public bool IsConnectedTo(string address)
        {
            // Scans every port and returns true at the first linked symbol with this address.
            for (int i = 0; i < GetNumPorts(); i++)
            {
                CPSLSymbolComponent pConnectedSymbol;
                CPSLLinkComponent pLink;
                if (GetConnectedSymbolComponent(i, out pLink, out pConnectedSymbol))
                {
                    if (pConnectedSymbol.GetAddress() == address)
                        return true;
                }
            }
            return false;
        }
        public List<CPSLSymbolComponent> GetFlipFlopsComponents()
        {
            var symbols = new List<CPSLSymbolComponent>();
            int val = GetFlipFlopIdx();
            string sConn1Pos = Common.mFlipFlopLogicMap[val];
            string sConn1Neg = Common.mFlipFlopLogicMap[val + 1];
            string sConn2Pos = Common.mFlipFlopLogicMap[val + 2];
            string sConn2Neg = Common.mFlipFlopLogicMap[val + 3];

            // Results follow port order, not the group's map order. A symbol linked on several
            // ports is added once per port.
            for (int i = 0; i < GetNumPorts(); i++)
            {
                CPSLSymbolComponent pConnectedSymbol;
                CPSLLinkComponent pLink;
                if (GetConnectedSymbolComponent(i, out pLink, out pConnectedSymbol))
                {
                    if (pConnectedSymbol.GetAddress() == sConn1Pos || pConnectedSymbol.GetAddress() == sConn1Neg || pConnectedSymbol.GetAddress() == sConn2Pos || pConnectedSymbol.GetAddress() == sConn2Neg)
                    {
                        symbols.Add(pConnectedSymbol);
                    }
                }
            }
            return symbols;
        }
        public CPSLSymbolComponent GetConnectedSymbol(string address)
        {
            for (int i = 0; i < GetNumPorts(); i++)
            {
                CPSLSymbolComponent pConnectedSymbol;
                CPSLLinkComponent pLink;
                if (GetConnectedSymbolComponent(i, out pLink, out pConnectedSymbol))
                {
                    if (pConnectedSymbol.GetAddress() == address)
                        return pConnectedSymbol;
                }
            }
            return null;
        }
        public void CreateRelatedComponents(int idx, ref CODComponentSet pExtSet, List<CPSLLinkComponent> links = null)
        {
            string sConn1Pos = Common.mFlipFlopLogicMap[idx];
            string sConn1Neg = Common.mFlipFlopLogicMap[idx + 1];
            string sConn2Pos = Common.mFlipFlopLogicMap[idx + 2];
            string sConn2Neg = Common.mFlipFlopLogicMap[idx + 3];

            var doc = (PSLDocument)mDiagram.Tag;
            var diag = Parent;
            SettingsDocumentItem setting1, setting2, setting3, setting4;
            // All four addresses must have document items. If any is missing, the method returns
            // before anything, including this flip-flop, is added to pExtSet or the diagram, and
            // m_created stays unchanged.
            if (!doc.GetItem(Common.GetColumn(sConn1Pos), Common.GetRow(sConn1Pos), out setting1) ||
                !doc.GetItem(Common.GetColumn(sConn1Neg), Common.GetRow(sConn1Neg), out setting2) ||
                !doc.GetItem(Common.GetColumn(sConn2Pos), Common.GetRow(sConn2Pos), out setting3) ||
                !doc.GetItem(Common.GetColumn(sConn2Neg), Common.GetRow(sConn2Neg), out setting4))
                return;

            pExtSet.Add(this);

            // Entries +0 and +1 become input symbols and are also given SYMSTATUS_VALID. Entries
            // +2 and +3 become output symbols without that flag.
            CPSLSymbol inSymbol1 = new CPSLSymbol(diag, true);
            inSymbol1.Create();
            inSymbol1.UpdateSymbol(setting1);
            inSymbol1.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_VALID | SYMSTATUS.SYMSTATUS_ACTIVE, true);
            pExtSet.Add(inSymbol1);
            CPSLSymbol inSymbol2 = new CPSLSymbol(diag, true);
            inSymbol2.Create();
            inSymbol2.UpdateSymbol(setting2);
            inSymbol2.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_VALID | SYMSTATUS.SYMSTATUS_ACTIVE, true);
            pExtSet.Add(inSymbol2);
            CPSLSymbol outSymbol1 = new CPSLSymbol(diag, false);
            outSymbol1.Create();
            outSymbol1.UpdateSymbol(setting3);
            outSymbol1.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
            pExtSet.Add(outSymbol1);
            CPSLSymbol outSymbol2 = new CPSLSymbol(diag, false);
            outSymbol2.Create();
            outSymbol2.UpdateSymbol(setting4);
            outSymbol2.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
            pExtSet.Add(outSymbol2);

            mDiagram.Nodes.Add(inSymbol1);
            mDiagram.Nodes.Add(inSymbol2);
            mDiagram.Nodes.Add(outSymbol1);
            mDiagram.Nodes.Add(outSymbol2);

            // Every link, for inputs and outputs alike, runs from the symbol's anchor 0 to this
            // flip-flop. When links is given, the links are collected there instead of being added
            // to the diagram.
            var link1 = new CPSLLinkComponent(mDiagram);
            link1.Origin = inSymbol1;
            link1.OriginAnchor = 0;
            link1.Destination = this;
            link1.DestinationAnchor = 2; // input 1
            if (links == null)
                mDiagram.Links.Add(link1);
            else
                links.Add(link1);

            var link2 = new CPSLLinkComponent(mDiagram);
            link2.Origin = inSymbol2;
            link2.OriginAnchor = 0;
            link2.Destination = this;
            link2.DestinationAnchor = 3; // input 2
            if (links == null)
                mDiagram.Links.Add(link2);
            else
                links.Add(link2);

            var link3 = new CPSLLinkComponent(mDiagram);
            link3.Origin = outSymbol1;
            link3.OriginAnchor = 0;
            link3.Destination = this;
            // Entry +2 attaches to anchor 1 (the output at 50%) and entry +3 to anchor 0 (the
            // output at 20%). Update's anchor-to-offset mapping mirrors this.
            link3.DestinationAnchor = 1;
            if (links == null)
                mDiagram.Links.Add(link3);
            else
                links.Add(link3);

            var link4 = new CPSLLinkComponent(mDiagram);
            link4.Origin = outSymbol2;
            link4.OriginAnchor = 0;
            link4.Destination = this;
            link4.DestinationAnchor = 0;
            if (links == null)
                mDiagram.Links.Add(link4);
            else
                links.Add(link4);

            // UpdateLayout finds these symbols through the group at mFlipFlopIdx, not idx, by way
            // of the links attached to this node.
            UpdateLayout();
            m_created = true;
        }
        public void UpdateLayout()
        {
            mDiagram.SuspendLinkRouter();

            string sConn1Pos = Common.mFlipFlopLogicMap[mFlipFlopIdx];
            string sConn1Neg = Common.mFlipFlopLogicMap[mFlipFlopIdx + 1];
            string sConn2Pos = Common.mFlipFlopLogicMap[mFlipFlopIdx + 2];
            string sConn2Neg = Common.mFlipFlopLogicMap[mFlipFlopIdx + 3];


            // Both side columns are aligned on the 20% line, where the S input and the first
            // output port are.
            var input = GetBounds().Top + GetBounds().Height * mInput1YPrc;
            var output = GetBounds().Top + GetBounds().Height * mOutput1YPrc;

            CPSLSymbolComponent cs1Pos = GetConnectedSymbol(sConn1Pos);
            CPSLSymbolComponent cs1Neg = GetConnectedSymbol(sConn1Neg);
            CPSLSymbolComponent cs2Pos = GetConnectedSymbol(sConn2Pos);
            CPSLSymbolComponent cs2Neg = GetConnectedSymbol(sConn2Neg);

            // The +0 symbol goes to the left of the box, centered on that line, and the +3 symbol
            // goes to the right. For example, top 100 and height 42 give a line at 108.4, so a
            // symbol 20 high moves to y 98.4.
            cs1Pos.Move(GetBounds().Left - Common.GATTER_GAP_X - cs1Pos.GetBounds().Width, input - cs1Pos.GetBounds().Height / 2);
            cs2Neg.Move(GetBounds().Right + Common.GATTER_GAP_X, output - cs2Neg.GetBounds().Height / 2);

            // The +1 symbol is stacked GATTER_GAP_Y below the +0 symbol, and the +2 symbol below
            // the +3 symbol. Each shares the left edge of the symbol above it and is not aligned
            // to the R input or the second output.
            cs1Neg.Move(cs1Pos.GetBounds().Left, cs1Pos.GetBounds().Bottom + Common.GATTER_GAP_Y);
            cs2Pos.Move(cs2Neg.GetBounds().Left, cs2Neg.GetBounds().Bottom + Common.GATTER_GAP_Y);

            RefreshLinks();

            mDiagram.ResumeLinkRouter(false);
        }
        #endregion
        #region Overriden Virutal functions
        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);

            // The group index is written after the base data, and LoadFrom reads it back as an
            // Int32 at the same position, so the two methods must change together.
            writer.Write(mFlipFlopIdx);
        }
        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);

            mFlipFlopIdx = reader.ReadInt32();
        }
        #endregion
        #region Helper methds for Complex Logic
        public void UpdateComplexLogic()
        {
            var components = GetFlipFlopsComponents();
            var comps = components.Where(x => x is CPSLSymbol).Cast<CPSLSymbol>();
            foreach (var flipFlopComp in comps.ToList())
            {
                // The match can be any CPSLSymbol node with the same address that is linked to a
                // composite, not only the one attached here. The first such node in diagram order
                // is used.
                var diagItem = mDiagram.Nodes.Where(x =>
                {
                    var sym = x as CPSLSymbol;
                    return sym != null && sym.GetAddress() == flipFlopComp.GetAddress() && (sym.FindConnectedComposite() != null);
                }).Cast<CPSLSymbol>().FirstOrDefault();
                if (diagItem != null)
                {
                    var comp = diagItem.FindConnectedComposite();

                    // A CPSLComposite_1N reconnects the matched symbol as an external input and
                    // keeps its swapped state. A CPSLComposite_Logic refreshes its flip-flop
                    // input, and other composite types are left alone.
                    var comp1n = comp as CPSLComposite_1N;
                    if (comp1n != null)
                    {
                        comp1n.FindAndConnectExtInput(diagItem, comp1n.IsSwapped);
                    }
                    else
                    {
                        var compLogic = comp as CPSLComposite_Logic;
                        if (compLogic != null)
                        {
                            compLogic.UpdateCompositeInputFlipFlop();
                        }
                    }
                }
            }
        }
        #endregion
    }
}
