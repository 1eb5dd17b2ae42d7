/*
 * Models a logic gate node on a MindFusion diagram. Anchor 0 is the output, placed by
 * RecalcPosition in the middle of the right edge, and every later anchor is an input spaced down
 * the left edge. Create builds the ports once, and RecalcPosition resizes the node from its input
 * count and lays out the anchors. GetInputPort and CheckConnectors add inputs when needed, and
 * RemoveUnusedPorts drops any port that no link uses. CreateOutputSymbol finds or creates the
 * symbol on the output port and links it. SaveTo and LoadFrom persist the caption text after the
 * base state.
 */
using System;
using System.Collections.Generic;
using MindFusion.Diagramming;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using MindFusion.Drawing;
using Studio.View.Module.Document;

namespace PSLLib.Symbols
{
    public class CPSLGatter : CPSLSymbolComponent
    {
        protected MindFusion.Diagramming.Diagram mDiag;
        /// <summary>
        /// Initial bounds at the origin with the fixed width and minimum height; RecalcPosition
        /// later adjusts the height to the number of inputs.
        /// </summary>
        static readonly Rectangle NodeRectangle = new Rectangle(0, 0, Common.GATTER_WIDTH, Common.GATTER_MIN_HEIGHT);

        protected String m_text; // Caption de la porte

        protected GATE_TYPE m_GatterType; // Type de la porte

        public GATE_TYPE GateType
        {
            get { return m_GatterType; }
            set { m_GatterType = value; }
        }

        public CPSLGatter(MindFusion.Diagramming.Diagram diag) : base(diag)
        {
            mDiag = diag;
            Tag = this;
        }

        /// <summary>
        /// Runs only once per instance because of m_created; later calls return true without adding
        /// ports. With inputsNum 0 only the output connector exists.
        /// </summary>
        public bool Create(int inputsNum)
        {
            if (m_created)
                return true;
                
            SetText(GetCaption());
            Bounds = NodeRectangle;
            EnabledHandles = AdjustmentHandles.Move;
            
            // The output connector is added before any input because RecalcPosition, GetOutputPort
            // and GetOutputSymbol all treat port index 0 as the output.
            AddConnector(true , -1);
            
            for (int i = 0; i < inputsNum; i++)
            {
                AddConnector(false , -1);
            }

            // Fixes the final height and anchor positions only after all connectors exist.
            RecalcPosition();
            
            m_created = true;
            
            return true;
        }

        public override void Draw(MindFusion.Drawing.IGraphics graphics, MindFusion.Diagramming.RenderOptions options)
        {
            base.Draw(graphics, options);

            Rectangle boundingRect = GetBoundsToDraw();
            // Read-only gates are filled with a different colour so that state is visible on the
            // canvas.
            using (System.Drawing.SolidBrush brFill = new System.Drawing.SolidBrush(GetStatus(SYMSTATUS.SYMSTATUS_READONLY)
                    ? Common.ReadOnlyStatusColor
                    : Common.NormalStatusColor))
            {
                graphics.FillRectangle(brFill, boundingRect);
            }
            graphics.DrawRectangle(Common.ForegroundPen, boundingRect);
            StringFormat format = new StringFormat();
            format.LineAlignment = StringAlignment.Center;
            format.Alignment = StringAlignment.Center;

            graphics.DrawString(m_text, Common.DefaultSymbolFont, Common.ForegroundBrush, boundingRect, format);
            // Port X and Y are percentages of the node bounds, as RecalcPosition sets them. They
            // are converted to diagram coordinates and shifted by 2.5 to centre the 5-unit circle;
            // for example, Bounds.X 10, Width 40 and Port.X 0 give x = 7.5.
            for (int iPort = 0; iPort < m_setPorts.Count; iPort++)
            {
                CPSLPort Port = m_setPorts[iPort] as CPSLPort;
                if (Port != null && Port.IsPortInverted())
                {
                    float x = this.Bounds.X + Port.X * this.Bounds.Width / 100 - 2.5f;
                    float y = this.Bounds.Y + Port.Y * this.Bounds.Height / 100 - 2.5f;
                    graphics.FillEllipse(Common.BackgroundBrush, x, y, 5, 5);
                    graphics.DrawEllipse(Common.ForegroundPen, x, y, 5, 5);
                }
            }
        }

        /// <summary>
        /// The height grows by one connector gap per input but never drops below the minimum. If
        /// the gap were 10 and the minimum 30, two inputs would give 30 and five would give 50.
        /// </summary>
        public static Size GetBoundSize(int numInputs)
        {
            return new Size(Common.GATTER_WIDTH, Math.Max(numInputs * Common.CONNECTOR_GAP, Common.GATTER_MIN_HEIGHT));
        }

        public string GetText()
        {
            return m_text;
        }

        public void SetText(string text)
        {
            m_text = text;
        }

        /// <summary>
        /// Delegates to the composite this gate is connected to; if there is none, nothing is
        /// shown.
        /// </summary>
        public virtual void ShowProperties()
        {
            CPSLComposite parent = FindConnectedComposite();
            if (parent != null)
                parent.ShowProperties();
        }

        public void RecalcPosition()
        {
            // Layout runs only when the anchor pattern and the port set have the same size;
            // otherwise neither the bounds nor the anchors change.
            if (AnchorPattern.Points.Count != GetNumPorts())
                return;

            int iInputCount = GetNumPorts();

            RectangleF boundingRect = this.Bounds;
            // Keeps the top-left corner and replaces only the size, which is computed from the
            // input ports alone.
            SizeF size = GetBoundSize(GetNumInputPorts());
            RectangleF rectNew = new RectangleF(boundingRect.Left, boundingRect.Top, size.Width, size.Height);
            this.Bounds = rectNew;

            if (AnchorPattern.Points.Count > 0)
            {
                // Anchor coordinates are percentages of the bounds, so (100, 50) is the middle of
                // the right edge.
                AnchorPattern.Points[0].X = 100f;
                AnchorPattern.Points[0].Y = 50f;

                int iInputSockets = AnchorPattern.Points.Count - 1;

                // Centres the block of inputs vertically. Example: height 60, gap 20 and 2 inputs
                // give a first y of 20 (33.3%) and a second of 40 (66.7%); a single input lands at
                // 50%.
                float fCurY = (this.GetBounds().Height - (iInputSockets - 1) * Common.CONNECTOR_GAP) / 2;
                for (int i = 1; i < AnchorPattern.Points.Count; i++)
                {
                    AnchorPoint port = AnchorPattern.Points[i];
                    port.X = 0f;
                    port.Y = fCurY / this.GetBounds().Height * 100;
                    fCurY += Common.CONNECTOR_GAP;
                }
                ReassignAnchorPoints();
            }
        }

        public CPSLPort GetOutputPort() // Sortie de la porte logique
        {
            if (GetNumPorts() < 1)
                return null;
            return GetPort(0);
        }
        public CPSLPort GetOutputPort(PointF ptPos)
        {
            if (GetNumPorts() < 1)
                return null;
            RectangleF bounds = this.GetBounds();
            // ptPos is a by-value struct, so these assignments are not seen by the caller; the
            // result is the same port as the overload without arguments.
            ptPos.X = bounds.Right;
            ptPos.Y = (bounds.Top + bounds.Bottom) / 2;
            return GetPort(0);
        }

        /// <summary>
        /// Returns the symbol linked on port 0, or null when nothing is connected there.
        /// </summary>
        public virtual CPSLSymbolComponent GetOutputSymbol()
        {
            CPSLLinkComponent link;
            CPSLSymbolComponent symbol;
            if (!GetConnectedSymbolComponent(0, out link, out symbol))
                return null;
            return symbol;
        }

        public virtual CPSLSymbolComponent GetInputComponent(int index = 0) // Entrée de la porte logique
        {
            // Input indices are zero-based among the inputs and shifted past the output at port 0,
            // so index 0 reads port 1. Indices outside the port range yield null.
            index++; // + 1

            if (index < 0 || index >= GetNumPorts())
                return null;

            CPSLLinkComponent link;
            CPSLSymbolComponent symbol;
            if (!GetConnectedSymbolComponent(index, out link, out symbol))
                return null;
            return symbol;
        }

        [CLSCompliant(false)]
        public void CreateControlsForTree(SettingsDocumentItem setting, CPSLLogicTree.PSLNODE p, ref CODComponentSet pSet)
        {
            SetText(GetCaption());

            CODComponentSet bSet = new CODComponentSet();
            // When the caller passes no set, a new one is created and handed back through the ref
            // parameter.
            bool canDelete = pSet == null;
            if (pSet == null)
                pSet = bSet;

            CPSLTreeTools.CreateLogicCluster(mDiag, ref p, this, ref pSet, setting, int.MaxValue);
        }

        public virtual CPSLSymbol CreateOutputSymbol(SettingsDocumentItem setting, 
                                   ref CODComponentSet pExtSet)
        {
            CPSLSymbol pSymbol;
            CODComponentSet pSet = new CODComponentSet();
            bool hasSymbol = false;
            CPSLLinkComponent pLink = null;

            // If nothing is connected to the output yet, a new symbol is created, placed to the
            // right of the gate, added to the caller's set, and given a link from the gate's
            // output anchor to the symbol's anchor 1. Otherwise the connected component is reused,
            // and the cast throws if it is not a CPSLSymbol.
            if (!GetConnectedSymbolComponent(0, out _, out CPSLSymbolComponent outputComponent))
            {
                pSymbol = new CPSLSymbol(mDiag, false);
                pSymbol.Create();
                pSet.Add(pSymbol);
                ArrangeDependentComponents(pSet, false);

                pExtSet.Add(pSymbol);

                pLink = new CPSLLinkComponent(mDiag)
                {
                    Origin = this,
                    Destination = pSymbol,
                    OriginAnchor = 0, // GateOutput port
                    DestinationAnchor = 1 // Command input port
                };
            }
            else
            {
                hasSymbol = true;
                pSymbol = (CPSLSymbol)outputComponent;
            }

            // The symbol's data comes from the document item at this gate's column and row. If
            // there is no such item, null is returned before anything is added to the diagram,
            // although a new symbol has already been put in pExtSet.
            if (!((PSLDocument)mDiag.Tag).GetItem(this.Column, this.Row, out var pi))
                return null;

            pSymbol.UpdateSymbol(pi);
            pSymbol.UpdateStatus(this);
            pSymbol.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, true);

            // Only a newly created symbol is added to the node collection; a reused one is left as
            // it is.
            if (!hasSymbol)
                mDiag.Nodes.Add(pSymbol);

            if (pLink != null)
            {
                // The link is added after its destination node and then routed so that its path
                // fits the current positions.
                mDiag.Links.Add(pLink);
                pLink.Route();
            }
            return pSymbol;
        }

        /// <summary>
        /// A pos of -1 is handed to InsertPort unchanged; Create, GetInputPort and CheckConnectors
        /// always call it with the default.
        /// </summary>
        protected CPSLPort AddConnector(bool isOutputPort, int pos = -1)
        {
            CPSLPort pPort = new CPSLPort(mDiag, isOutputPort);
            if (pPort != null)
            {
                InsertPort(pos, pPort);
            }
            return pPort;
        }

        public CPSLPort GetInputPort(int pos)
        {
            int iInputSockets = GetNumInputPorts();

            // Adds as many inputs as needed for pos to exist. Example: with 2 inputs and pos 3,
            // count is 2, so two inputs are added and the layout is recalculated; when pos is
            // below the input count, count is 0 or negative and nothing changes.
            int count = pos - iInputSockets + 1;
            for (int i = 0; i < count; i++)
            {
                AddConnector(false);
            }

            if (count > 0)
                RecalcPosition();

            return GetPort(pos);
        }

        public void UpdateOutputComponentStatus()
        {
            // Does nothing when the output is unconnected or when its component is not a
            // CPSLSymbol.
            var outCom = GetOutputSymbol() as CPSLSymbol;
            outCom?.UpdateStatus(this);
        }

        public void ArrangeDependentComponents(CODComponentSet setComps, bool input, bool isSwapped = false)
        {
            // The first pass counts the symbols whose input flag matches; if there are none,
            // nothing moves.
            int iCount = setComps.Count;
            int iCountInput = 0;
            foreach (DiagramNode com in setComps)
            {
                CPSLSymbol symbol = com as CPSLSymbol;
                if (symbol == null || symbol.IsInputSymbol() != input)
                    continue;

                iCountInput++;
            }
            if (iCountInput == 0)
                return;

            RectangleF boundingRect = GetBounds();
            SizeF size = boundingRect.Size;

            // Every component is assumed to have the size of the first entry in the set, even when
            // that entry is not itself placed.
            SizeF sizeCom = setComps[0].Bounds.Size;
            float fStepY = Common.GATTER_GAP_Y + sizeCom.Height;

            // The column is centred on the gate. Example: gate height 60, symbol height 20,
            // vertical gap 10 and two symbols give a total of 50, so y starts 5 below the top and
            // the next is at 35.
            float fStartY = iCountInput * sizeCom.Height + (iCountInput - 1) * Common.GATTER_GAP_Y;

            float y = boundingRect.Top + (size.Height - fStartY) / 2;
            // Inputs go to the left of the gate unless isSwapped is set; outputs, and swapped
            // inputs, go to the right.
            float x = input && !isSwapped
                    ? boundingRect.Left - sizeCom.Width - Common.GATTER_GAP_X
                    : boundingRect.Right + Common.GATTER_GAP_X;
            for (int i = 0; i < iCount; i++)
            {
                DiagramNode pCom = setComps[i];
                CPSLSymbol symbol = pCom as CPSLSymbol;
                if (symbol == null || symbol.IsInputSymbol() != input)
                    continue;

                pCom.Move(x, y);
                y += fStepY;

            }
        }

        public override bool AcceptLink(CPSLSymbolComponent source)
        {
            // The gate accepts no interactive links from any source; its links are created in
            // code, as in CreateOutputSymbol.
            return false;
        }

        public override bool CanBeLinkStartPoint()
        {
            return false;
        }
        public override bool CanBeLinkEndPoint()
        {
            return false;
        }

        public void GetDirectlyConnectedSymbols(out CODComponentSet inputs, out CODComponentSet outputs)
        {
            inputs = new CODComponentSet();
            outputs = new CODComponentSet();
            // Collects the CPSLSymbol at either end of each link, sorted by whether it reports
            // itself as an input symbol.
            GetConnectedSymbols(GetAllLinks(), inputs, outputs);
        }

        void GetConnectedSymbols(DiagramLinkCollection links, CODComponentSet inputs, CODComponentSet outputs)
        {
            foreach (DiagramLink link in links)
            {
                CPSLSymbol source = link.Origin as CPSLSymbol;
                if (source != null)
                {
                    if (source.IsInputSymbol())
                    {
                        inputs.Add(source);
                    }
                    else
                    {
                        outputs.Add(source);
                    }
                }
                CPSLSymbol dest = link.Destination as CPSLSymbol;
                if (dest != null)
                {
                    if (dest.IsInputSymbol())
                    {
                        inputs.Add(dest);
                    }
                    else
                    {
                        outputs.Add(dest);
                    }
                }
            }
        }

        public virtual void CheckConnectors()
        {
            DiagramLinkCollection links = GetAllLinks();

            // Keeps one spare connector: when ports do not outnumber links, one more input is
            // added. Example: 3 ports with 3 links gives a fourth port.
            if (GetNumPorts() <= links.Count)
            {
                AddConnector(false);
                RecalcPosition();
                RefreshLinks();
            }
        }

        public void RemoveUnusedPorts()
        {
            // Unused ports are collected first and removed afterwards so that m_setPorts is not
            // changed while it is being enumerated. The output port is removed as well if no link
            // uses it.
            List<AnchorPoint> portsToBeRemoved = new List<AnchorPoint>();
            foreach (AnchorPoint port in m_setPorts)
            {
                if (!IsPortUsed(port))
                {
                    portsToBeRemoved.Add(port);
                }
            }
            foreach (var port in portsToBeRemoved)
            {
                m_setPorts.Remove(port);
            }

            ReassignAnchorPoints();
            // The caption depends on the input count, so it is refreshed after ports are removed.
            UpdateCaption();
        }

        bool IsPortUsed(AnchorPoint port)
        {
            return GetAllLinks().Any(x =>
            {
                // Takes the anchor index at this node's end of each link and compares that anchor
                // point with the port by reference.
                int isOrigin = x.Origin == this ? x.OriginAnchor : x.DestinationAnchor;
                AnchorPoint currentPort = AnchorPattern.Points[isOrigin];
                return port == currentPort;
            });
        }
        
        public override void UpdateCaption()
        {
            if (this.m_GatterType == GATE_TYPE.BUFFER)
            {
                mCaption = "";
            }
            else if(this.m_GatterType == GATE_TYPE.AND)
            {
                mCaption = "\x26"; // "&"
            }
            else
            {
                // Any gate type other than BUFFER or AND picks its caption from whether there is
                // more than one input.
                mCaption = GetNumInputPorts() > 1 ? "\x2265\x31" : "\x31"; // "≥1" : "1"
            }
        }

        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
            // The text is written after the base data, and LoadFrom reads it back in the same
            // order, so the two must change together.
            writer.Write(m_text);
        }
        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
            m_text = reader.ReadString();
        }
    }
}
