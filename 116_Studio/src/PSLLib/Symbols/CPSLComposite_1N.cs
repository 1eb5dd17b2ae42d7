/*
 * Implements a diagram composite that joins one setting cell to a single input symbol and one
 * output symbol, and can mirror that pair so the input sits on the right. Editing or creating the
 * composite reads the cell's index list from the document and rebuilds or updates the input symbol
 * from its first entry. It then re-links neighbouring logic and attaches any flip-flop the chosen
 * logic item maps to. IsSwapped is shared by layout, linking and flip-flop placement, and it is
 * persisted after the base data. Link removals run with the document's mIgnoreLinkEvents flag
 * raised.
 */
using IEC103DotNetDriver.File.Iec103;
using MindFusion.Diagramming;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
    /// <summary>
    /// Composite of type IOSYMBOLID_1N whose setting value is a list of logic item indexes of which
    /// only the first entry is used. Its input and output are found through the directly connected
    /// symbols rather than stored in fields.
    /// </summary>
    public class CPSLComposite_1N : CPSLComposite
    {
        /// <summary>
        /// True once SwapInputAndOutput has exchanged the input and output, and restored by
        /// LoadFrom. Nothing in this class sets it back to false after construction. It decides
        /// which side gets the input in layout, linking and flip-flop lookup.
        /// </summary>
        public bool IsSwapped { get; private set; }

        /// <summary>
        /// Starts as an unindexed OR-type composite marked active and uninitialized. Tag points at
        /// the instance itself so that ShowProperties can read the composite back through Tag.
        /// </summary>
        public CPSLComposite_1N(Diagram diag) :
            base(diag)
        {
            m_index = -1;
            m_GatterType = GATE_TYPE.OR;
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
            m_type = IOSYMBOL.IOSYMBOLID_1N;
            Tag = this;
            IsSwapped = false;
        }

        /// <summary>
        /// Creates, places and links the flip-flop with the given index if the diagram has none
        /// yet. A negative index leaves the set empty, so nothing happens.
        /// </summary>
        private void UpdateFlipFlops(int forceAddFlipFlopIdx)
        {
            IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;
            GetAddress();
            SettingsDocumentItem settingItem;
            doc.GetItem(this.Column, this.Row, out settingItem);

            HashSet<int> flipFlopIdxSet = new HashSet<int>();
            if (forceAddFlipFlopIdx >= 0)
            {
                flipFlopIdxSet.Add(forceAddFlipFlopIdx);
            }

            foreach (int flipFlopIdx in flipFlopIdxSet)
            {
                // An existing flip-flop is looked up by its index so that two nodes for the same
                // flip-flop are never created.
                CPSLFlipFlop flipflop = mDiag.Nodes.Where(x => { CPSLFlipFlop ff = x as CPSLFlipFlop; return (ff != null && ff.GetFlipFlopIdx() == flipFlopIdx); })
                        .Cast<CPSLFlipFlop>().FirstOrDefault();
                if (flipflop == null)
                {
                    flipflop = new CPSLFlipFlop(mDiag, flipFlopIdx);
                    flipflop.Create();
                    RectangleF bounds = GetBoundingRectOfComposite();
                    PointF pos = bounds.Location;

                    // When swapped, the flip-flop goes just right of the composite's bounds at
                    // their top edge. Otherwise it is pushed one extra gap plus a node width
                    // further right and placed below the bounds by the minimum gate height.
                    if (IsSwapped)
                    {
                        pos.X = bounds.Right + Common.GATTER_GAP_X;
                    }
                    else
                    {
                        pos.X = bounds.Right + Common.GATTER_GAP_X * 2 + CPSLSymbol.NodeWidth;
                        pos.Y = bounds.Bottom + Common.GATTER_MIN_HEIGHT;
                    }
                    flipflop.Move(pos.X, pos.Y);

                    mDiag.Nodes.Add(flipflop);

                    CODComponentSet pExtSet = new CODComponentSet();
                    // Related components are gathered into pExtSet so the model can check them
                    // against the current content bounds before the links are refreshed.
                    flipflop.CreateRelatedComponents(flipFlopIdx, ref pExtSet, null);

                    CPSLModel pslModelView = new CPSLModel(mDiag);
                    RectangleF contentBounds = pslModelView.GetContentBounds();
                    pslModelView.CheckInsertBounds(pExtSet, contentBounds.Location);

                    flipflop.RefreshLinks();
                }
            }
        }

        /// <summary>
        /// Brings the attached flip-flop in line with the cell's current value. A new index
        /// replaces or adds a flip-flop, and an empty or unmapped value removes an existing one. It
        /// returns early when the composite has no parent diagram or the cell item cannot be read.
        /// </summary>
        public void UpdateFlipFlop()
        {
            Diagram d = Parent;

            if (d == null)
            {
                return;
            }

            PSLDocument doc = (d.Tag as PSLDocument);

            SettingsDocumentItem settingItem = null;
            if (!doc.GetItem(this.Column, this.Row, out settingItem))
            {
                return;
            }
            if (settingItem == null)
            {
                return;
            }
            AIec103Setting valueInfo = (settingItem.Tag as AIec103Setting);

            // Stays -1 unless the first logic item's cell address occurs in the flip-flop map.
            int flipFlopIdx = -1;
            if (valueInfo.ValueByIndex.Count > 0)
            {
                int logicItemIdx = valueInfo.ValueByIndex[0];
                string cellAddress = ((List<LogicItem>)valueInfo.IndexStrings_AsPossibleLogicItems())[logicItemIdx].CellAddress;
                // The map is read in groups of four addresses, and a match stores the group's
                // starting offset. For example, if the address equals map entry 5, the match falls
                // in the group starting at 4, so flipFlopIdx becomes 4.
                for (int i = 0; i < Common.mFlipFlopLogicMap.Count; i += 4)
                {
                    for (int j = 0; j < 4; j++)
                    {
                        string flipFlopAddress = Common.mFlipFlopLogicMap[i + j];
                        if (cellAddress == flipFlopAddress)
                        {
                            flipFlopIdx = i;
                            break;
                        }
                    }
                }
            }

            DiagramLink link;
            CPSLSymbol symbolAbove;
            CPSLFlipFlop existingFF;
            // The flip-flop hangs off the output symbol normally, and off the input symbol once
            // the pair is swapped.
            if (!IsSwapped)
            {
                symbolAbove = GetOutputSymbol() as CPSLSymbol;
            }
            else
            {
                symbolAbove = GetInputComponent(0) as CPSLSymbol;
            }

            link = null;
            existingFF = null;

            if (symbolAbove != null)
            {
                existingFF = symbolAbove.FindOutputConnectedFlipFlop(out link);
            }

            // The value no longer maps to any flip-flop, so the link and the old flip-flop are
            // dropped. The event flag is held only for the removal.
            if (existingFF != null && flipFlopIdx == -1)
            {
                doc.mIgnoreLinkEvents = true;
                mDiag.Links.Remove(link);
                doc.mIgnoreLinkEvents = false;

                // remove flipflop
                RemoveFlipFlop(existingFF);
            }

            // The right flip-flop is already attached, so nothing needs to be rebuilt.
            if ((existingFF != null && existingFF.GetFlipFlopIdx() == flipFlopIdx) && flipFlopIdx >= 0)
            {
                return;
            }

            if (flipFlopIdx >= 0)
            {
                UpdateLayout();

                // A flip-flop for a different index is detached first, so at most one stays linked
                // to this composite.
                if (existingFF != null && existingFF.GetFlipFlopIdx() != flipFlopIdx)
                {
                    doc.mIgnoreLinkEvents = true;
                    mDiag.Links.Remove(link);
                    doc.mIgnoreLinkEvents = false;

                    // remove flipflop
                    RemoveFlipFlop(existingFF);
                }
                // check if flipflop exists
                var flipflopNode = mDiag.Nodes.Where(x => { CPSLFlipFlop ff = x as CPSLFlipFlop; return (ff != null && ff.GetFlipFlopIdx() == flipFlopIdx); })
                        .Cast<CPSLFlipFlop>().FirstOrDefault();
                if (flipflopNode == null)
                {
                    UpdateFlipFlops(flipFlopIdx);
            
                    // The query is repeated because UpdateFlipFlops adds the node without
                    // returning it.
                    flipflopNode = mDiag.Nodes.Where(x => { CPSLFlipFlop ff = x as CPSLFlipFlop; return (ff != null && ff.GetFlipFlopIdx() == flipFlopIdx); })
                        .Cast<CPSLFlipFlop>().FirstOrDefault();
                }

                if (flipflopNode == null)
                {
                    return;
                }

                // The loop covers flip-flop input slots 0 to 3. Each symbol connected there is
                // re-linked through FindAndConnectToFlipFlop before the flip-flop lays itself out.
                for (int i = 0; i < 4; i++)
                {
                    CPSLSymbolComponent inputSymbol;
                    CPSLLinkComponent nPSLLink;
                    if (flipflopNode.GetConnectedSymbolComponent(i, out nPSLLink, out inputSymbol))
                    {
                        CPSLSymbol symbol = inputSymbol as CPSLSymbol;
                        if (symbol != null)
                        {
                            FindAndConnectToFlipFlop(symbol);
                        }
                    }
                }
                flipflopNode.UpdateLayout();
            }
        }

        /// <summary>
        /// Opens the edit dialog for the cell and applies the result. It updates or recreates the
        /// input, or deletes the whole composite when the value was cleared and no input symbol is
        /// left. Read-only symbols only show a warning.
        /// </summary>
        public override void ShowProperties()
        {
            if (GetStatus(SYMSTATUS.SYMSTATUS_READONLY) == true)
            {
                MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            PSLDocument doc = (Parent.Tag as PSLDocument);

            CPSLComposite composite = this.Tag as CPSLComposite;
            if (composite != null)
            {
                SettingsDocumentItem settingItem = null;
                // A cancelled edit or a missing item leaves the diagram unchanged.
                if (!doc.EditItem(composite.Column, composite.Row, out settingItem, true))
                {
                    return;
                }
                if (settingItem == null)
                {
                    return;
                }
                AIec103Setting valueInfo = (settingItem.Tag as AIec103Setting);
              
                CPSLSymbol input = composite.GetInputComponent() as CPSLSymbol;
                if (input != null)
                {
                    // A flip-flop input is not updated from the value. Its link to this composite
                    // is removed and the flip-flop it belongs to is laid out again.
                    if (input.IsFlipFlopSymbol)
                    {
                        DiagramLink link = this.GetAllLinks().Where(x => x.Origin == input || x.Destination == input).FirstOrDefault();
                        if (link != null)
                        {
                            doc.mIgnoreLinkEvents = true;
                            mDiag.Links.Remove(link);
                            CPSLFlipFlop nPSLFlipFlop = mDiag.Nodes.Where(x => { CPSLFlipFlop ff = x as CPSLFlipFlop; return (ff != null && ff.GetConnectedSymbol(input.GetAddress()) != null); })
                                .Cast<CPSLFlipFlop>().FirstOrDefault();

                            if (nPSLFlipFlop != null)
                            {
                                nPSLFlipFlop.UpdateLayout();
                                input.RefreshLinks();
                            }
                            doc.mIgnoreLinkEvents = false;
                        }
                    }
                    else
                    {
                        if (valueInfo.ValueByIndex.Count > 0)
                        {
                            input.UpdateSymbol(valueInfo.ValueByIndex[0], settingItem);
                        }
                    }
                }
                
                UpdateFlipFlop();

                // The step after this one runs only if the input is gone or is not a CPSLSymbol.
                // With a value, a fresh input is created facing the current swap direction.
                // Without one, the composite and an output at its own address are removed.
                if (!(composite.GetInputComponent() is CPSLSymbol))
                {
                    if (input != null && (!input.IsFlipFlopSymbol))
                    {
                        mDiag.Nodes.Remove(input);
                    }

                    if (valueInfo.ValueByIndex.Count > 0)
                    {
                        input = CreateNewInput(IsSwapped);
                    }
                    else
                    {
                        CPSLSymbolComponent output = GetOutputSymbol();
                        if (output != null && output.GetAddress() == GetAddress())
                        {
                            mDiag.Nodes.Remove(output);
                        }
                        mDiag.Nodes.Remove(this);
                        return;
                    }
                }
                if (valueInfo.ValueByIndex.Count > 0)
                {
                    if (input != null)
                    {
                        input.UpdateConnectedComponents(valueInfo);
                        input.UpdateSymbol(valueInfo.ValueByIndex[0], settingItem);
                    }
                }

                // The order of linking depends on the swap state. Swapped composites merge
                // matching inputs before connecting to an external logic input, while normal ones
                // connect the logic output first. In both cases, a successful merge selects the
                // base layout instead of this class's layout.
                CheckCompleteComposite();
                bool refreshLinks = true;
                if (IsSwapped)
                {
                    refreshLinks = !FindAndMergeMatchingInputs(null);
                    FindAndConnectLogicExtInput();
                }
                else
                {
                    FindAndConnectLogicOutput(input);
                    refreshLinks = !FindAndMergeMatchingInputs(null);
                }
                if (refreshLinks)
                {
                    UpdateLayout();
                }
                else
                {
                    base.UpdateLayout();
                }

                RefreshLinks();

                // An emptied value also clears whatever components hang off the input.
                if (valueInfo.ValueByIndex.Count == 0)
                {
                    input.RemoveConnectedComponents();
                }
            }
        }

        /// <summary>
        /// Places the input and output on either side of the composite and centres both vertically
        /// on it. When swapped, the output is placed on the left and the input on the right.
        /// </summary>
        public override void UpdateLayout()
        {
            CPSLSymbolComponent actualInput = null;
            CPSLSymbolComponent leftComponent;
            CPSLSymbolComponent rightComponent;
            if (IsSwapped)
            {
                rightComponent = GetInputComponent(0);
                leftComponent = GetOutputSymbol();
                actualInput = rightComponent;
            }
            else
            {
                rightComponent = GetOutputSymbol();
                leftComponent = GetInputComponent(0);
                actualInput = leftComponent;
            }

            PointF center = GetCenter();
            if (rightComponent != null)
            {
                // The right-hand symbol starts one gap past the right edge. Its Y is the
                // composite's centre minus half its height, so a symbol 30 high at centre Y 100
                // gets Y 85.
                float x = this.Bounds.Right + Common.GATTER_GAP_X;
                float y = center.Y - rightComponent.Bounds.Height / 2;
                rightComponent.Move(x, y);
            }

            if (leftComponent != null)
            {
                // The left-hand symbol ends one gap before the left edge. For example, with X 100,
                // a gap of 20 and a width of 40, its X is 40.
                float fX = this.Bounds.X - Common.GATTER_GAP_X - leftComponent.Bounds.Width;
                float fY = center.Y - leftComponent.Bounds.Height / 2;
                leftComponent.Move(fX, fY);
            }
            
            CODComponentSet ppOutput = new CODComponentSet();
            GetAllDependents(ppOutput);

            // A flip-flop wired to the actual input follows the move, and the input's links are
            // redrawn afterwards.
            if (actualInput != null)
            {
                CPSLFlipFlop connectedFlipFlop = mDiag.Nodes.Where(x => { CPSLFlipFlop ff = x as CPSLFlipFlop; return (ff != null && ff.GetConnectedSymbol(actualInput.GetAddress()) != null); })
                    .Cast<CPSLFlipFlop>().FirstOrDefault();

                if (connectedFlipFlop != null)
                {
                    connectedFlipFlop.UpdateLayout();
                    actualInput.RefreshLinks();
                }
            }
        }

        /// <summary>
        /// Only CPSLSymbol sources are accepted. An input symbol is accepted only while the input
        /// slot is free, and any other symbol only while the output slot is free.
        /// </summary>
        public override bool AcceptLink(CPSLSymbolComponent source)
        {
            bool acceptLink = false;

            CPSLSymbol input = source as CPSLSymbol;
            if (input != null)
            {
                if (input.IsInputSymbol())
                {
                    acceptLink = (GetInputComponent() == null);
                }
                else
                {
                    acceptLink = (GetOutputSymbol() == null);
                }
            }
            return acceptLink;
        }

        /// <summary>
        /// The composite stays linkable from either end while either its input or its output is
        /// missing.
        /// </summary>
        public override bool CanBeLinkStartPoint()
        {
            return (GetOutputSymbol()== null) || (GetInputComponent() == null);
        }

        public override bool CanBeLinkEndPoint()
        {
            return (GetOutputSymbol() == null) || (GetInputComponent() == null);
        }

        /// <summary>
        /// Tests one bit of b. For example, b = 5 and pos = 2 gives 5 &amp; 4 = 4, so the result is
        /// true.
        /// </summary>
        public bool IsBitSet(int b, int pos)
        {
            return (b & (1 << pos)) != 0;
        }

        /// <summary>
        /// Builds a fresh input and output for the cell and adds both to pExtSet. It applies a swap
        /// when the settings call for one, then links flip-flops and logic. The setting argument is
        /// always overwritten by the document lookup. m_created is set only if that lookup
        /// succeeds.
        /// </summary>
        public override void CreateRelatedComponents(SettingsDocumentItem setting, ref CODComponentSet pExtSet, bool editMode = true)
        {
            var docRoot = mDiag.Tag as PSLDocument;

            Diagram d = Parent;

            if (editMode)
            {
                if (!docRoot.EditItem(this.Column, this.Row, out setting, true))
                {
                    return;
                }
            }
            else
            {
                if (!docRoot.GetItem(this.Column, this.Row, out setting))
                {
                    return;
                }
            }

            List<int> listOfIndexIdxSet = (setting.Tag as AIec103Setting).ValueByIndex;

            // Any old input is removed so that the composite ends with exactly one input symbol.
            CPSLSymbolComponent input = GetInputComponent();
            if (input != null)
            {
                d.Nodes.Remove(input);
            }

            CPSLSymbol newInput = CreateNewInput();

            if (listOfIndexIdxSet.Count > 0)
            {
                newInput.UpdateSymbol(listOfIndexIdxSet[0], setting);
            }

            CPSLSymbol output = CreateOutputSymbol(setting, ref pExtSet);

            pExtSet.Add(newInput);
            pExtSet.Add(output);

            bool refreshLinks = true;
            // The swap is applied only to a composite that is not yet swapped. After a swap, the
            // output is connected through the signal-assignment address instead of the normal
            // logic output.
            if (!IsSwapped && ShouldInputAndOutputBeSwapped())
            {
                SwapInputAndOutput();
                UpdateFlipFlop();
                FindAndConnectLogicOutputForSigAssign();

                refreshLinks = !FindAndMergeMatchingInputs(null);
            }
            else
            {
                UpdateFlipFlop();
                FindAndConnectLogicOutput(newInput);
                refreshLinks = !FindAndMergeMatchingInputs(null);

                RefreshLinks();
            }
            
            // When a merge succeeded, the base layout is used so the merged inputs are not
            // repositioned by this class.
            if (refreshLinks)
            {
                UpdateLayout();
            }
            else
            {
                base.UpdateLayout();
            }

            m_created = true;
        }

        /// <summary>
        /// Adds a new input symbol to the parent diagram and links this composite to it. When
        /// swapped, the symbol is turned 180 degrees and the anchors become 0 on this composite and
        /// 1 on the input. Otherwise they are 1 and 0.
        /// </summary>
        public CPSLSymbol CreateNewInput(bool swapped = false)
        {
            Diagram d = Parent;

            CPSLSymbol newInput = new CPSLSymbol(d, true);
            newInput.Create();
            d.Nodes.Add(newInput);

            // Setup a link
            CPSLLinkComponent link = new CPSLLinkComponent(d);
            link.Origin = this;
            link.Destination = newInput;

            if(swapped == true)
            {
                newInput.RotationAngle += 180;
                link.OriginAnchor = 0;
                link.DestinationAnchor = 1;
            }
            else
            {
                link.OriginAnchor = 1;
                link.DestinationAnchor = 0;
            }
            d.Links.Add(link);
            return newInput;
        }

        /// <summary>
        /// Replaces the whole value with a single index, since this composite holds one logic item.
        /// It then re-checks the composite.
        /// </summary>
        [CLSCompliant(false)]
        public override void UpdateSettingValue(AIec103Setting setting, CPSLSymbol input, LogicItem newValue)
        {
            IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;

            List<int> listOfIndex = new List<int> { newValue.Idx };
            doc.SetSettingValueByIndex(setting, listOfIndex);

            CheckCompleteComposite();
        }

		/// <summary>
		/// Clears the value to an empty index list whatever address is passed. It does nothing if
		/// the cell item cannot be read.
		/// </summary>
		public override void RemoveInputFromValue(string inputAddress)
        {
            IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;

            List<int> listOfIndex = new List<int>();

            SettingsDocumentItem si = null;
            if(!doc.GetItem(this.Column, this.Row, out si))
            {
                return;
            }
            doc.SetSettingValueByIndex((si.Tag as AIec103Setting), listOfIndex);

            CheckCompleteComposite();
        }

        public override void CheckConnectors()
        {
            
        }

        /// <summary>
        /// Swaps the screen positions of input and output, rotates the output by 180 degrees and
        /// rebuilds both links from this composite. It does nothing unless both symbols exist. Each
        /// symbol must already have at least one link, because its first link is the one replaced.
        /// </summary>
        public void SwapInputAndOutput()
        {
            CPSLSymbol input = GetInputComponent() as CPSLSymbol;
            CPSLSymbol output = GetOutputSymbol() as CPSLSymbol;

            if (input != null && output != null)
            {
                float inputX = input.Bounds.X;
                float inputY = input.Bounds.Y;
                float outputX = output.Bounds.X;
                float outputY = output.Bounds.Y;

                input.Move(outputX, outputY);
                output.Move(inputX, inputY);

                input.RotationAngle = 0;
                output.RotationAngle = 180;

                DiagramLink inputLink = input.GetAllLinks().ToList()[0];
                DiagramLink outputLink = output.GetAllLinks().ToList()[0];

                IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;
                doc.mIgnoreLinkEvents = true;
                mDiag.Links.Remove(inputLink);
                mDiag.Links.Remove(outputLink);

                inputLink = new CPSLLinkComponent(mDiag);
                inputLink.Origin = this;
                inputLink.Destination = input;
                // The new links use anchor 0 on this composite for the input and anchor 1 for the
                // output, with anchor 0 on both symbols.
                inputLink.OriginAnchor = 0;
                inputLink.DestinationAnchor = 0;

                outputLink = new CPSLLinkComponent(mDiag);
                outputLink.Origin = this;
                outputLink.Destination = output;
                outputLink.OriginAnchor = 1;
                outputLink.DestinationAnchor = 0;

                mDiag.Links.Add(inputLink);
                mDiag.Links.Add(outputLink);

                doc.mIgnoreLinkEvents = false;

                // The flag is set only after the links are rebuilt, so a missing input or output
                // leaves the composite unswapped.
                IsSwapped = true;
            }
        }

        /// <summary>
        /// Returns the output from the second set given by GetDirectlyConnectedSymbols. With
        /// several candidates, it picks the one at this composite's own Column and Row. With one,
        /// it takes that one. With none, it returns null.
        /// </summary>
        public override CPSLSymbolComponent GetOutputSymbol()
        {
            CPSLSymbolComponent outputSymbol = null;
            CODComponentSet inputSymbols;
            CODComponentSet outputSymbols;
            GetDirectlyConnectedSymbols(out outputSymbols, out inputSymbols);

            if (inputSymbols.Count > 1)
            {
                outputSymbol = (CPSLSymbolComponent)inputSymbols.Where(x => (((CPSLSymbolComponent)x).Column == this.Column && 
                                                                             ((CPSLSymbolComponent)x).Row == this.Row)).FirstOrDefault();
            }
            else if (inputSymbols.Count == 1)
            {
                CPSLSymbolComponent symbol = inputSymbols[0] as CPSLSymbolComponent;
                if (symbol != null)
                {
                    outputSymbol = symbol;
                }
            }

            return outputSymbol;
        }

        /// <summary>
        /// With exactly one symbol in the first set, that symbol is the input. If the second set
        /// has more than one symbol, the first one not at this composite's address overrides it,
        /// since the output shares that address.
        /// </summary>
        public override CPSLSymbolComponent GetInputComponent(int index = 0)
        {
            CPSLSymbolComponent inputSymbol = null;

            CODComponentSet inputSymbols;
            CODComponentSet outputSymbols;
            GetDirectlyConnectedSymbols(out inputSymbols, out outputSymbols);

            if (inputSymbols.Count == 1)
            {
                CPSLSymbolComponent symbol = inputSymbols[0] as CPSLSymbolComponent;
                if (symbol != null)
                {
                    inputSymbol = symbol;
                }
            }

            if (outputSymbols.Count > 1)
            {
                inputSymbol = (CPSLSymbolComponent)outputSymbols.Where(x => (x as CPSLSymbolComponent != null 
                                && ((x as CPSLSymbolComponent).Column != this.Column || !(x as CPSLSymbolComponent).Row.Equals(this.Row)))).FirstOrDefault();
            }
            return inputSymbol;
        }

        /// <summary>
        /// The swap applies when the cell's group name, in the reference language, is a key of
        /// mSettingsToSwapMap and the setting name starts with the mapped text, with spaces ignored
        /// on both sides. For example, a mapped "Out put" matches the setting "Output 2".
        /// </summary>
        public bool ShouldInputAndOutputBeSwapped()
        {
            IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;
            string subGroupName = doc.GetGroupNameInReferenceLanguage(this.Column, this.Row).Trim();
            string settingName = doc.GetSettingNameInReferenceLanguage(this.Column, this.Row).Trim();

            return Common.mSettingsToSwapMap.ContainsKey(subGroupName) && settingName.Replace(" ", "").StartsWith(Common.mSettingsToSwapMap[subGroupName].Replace(" ", ""));
        }

        /// <summary>
        /// Connects to the non-input symbol at the address that Common derives from this cell for
        /// signal assignment. If no address or symbol is found, nothing changes.
        /// </summary>
        public void FindAndConnectLogicOutputForSigAssign()
        {
            int col, row;

            bool found = Common.GetOutputAddressBasedOnSigAssign(Column, Row, out col, out row);

            if (found)
            {
                CPSLSymbol foundSymbol = mDiag.Nodes.Where(x => { CPSLSymbol ff = x as CPSLSymbol; return (ff != null && !ff.IsInputSymbol() && ff.Column == col && ff.Row == row); })
                                .Cast<CPSLSymbol>().FirstOrDefault();
                if (foundSymbol != null)
                {
                    FindAndConnectSigAssign(foundSymbol, this.Column, this.Row);
                }
            }
        }

        /// <summary>
        /// Links the input to a logic composite's input symbol at the same address, skipping
        /// signal-assignment inputs. The link router is suspended while linking and resumed before
        /// the links are refreshed.
        /// </summary>
        private void FindAndConnectLogicExtInput()
        {
            CPSLSymbol input = GetInputComponent(0) as CPSLSymbol;
            if(input != null)
            {
                CPSLSymbol foundSymbol = mDiag.Nodes.Where(x => { CPSLSymbol ff = x as CPSLSymbol; return (ff != null && ff.FindConnectedComposite() is CPSLComposite_Logic && ff.IsInputSymbol()
                                            && !ff.IsSignalAssignmentInput && ff.Column == input.Column 
                                            && ff.Row == input.Row); }).Cast<CPSLSymbol>().FirstOrDefault();
                if(foundSymbol != null)
                {
                    mDiag.SuspendLinkRouter();
                    LinkComplexLogicComponents(foundSymbol, input, true, false);
                    mDiag.ResumeLinkRouter(false);
                    RefreshLinks();
                }
            }
        }

        /// <summary>
        /// Re-evaluates every node attached to the input after its value changed. The input must
        /// exist, because it is dereferenced without a check. Events and the link router stay
        /// suspended until all nodes are updated, and links are refreshed only afterwards.
        /// </summary>
        public override void UpdateComplexLogic(SettingsDocumentItem settingItem)
        {
            IEC103PSLDocument doc = mDiag.Tag as IEC103PSLDocument;
            CPSLModel model = new CPSLModel(mDiag);

            AIec103Setting setting = settingItem.Tag as AIec103Setting;

            CPSLSymbol input = GetInputComponent() as CPSLSymbol;
            List<DiagramNode> connectedNodes = input.GetDirectlyConnectedComponents();

            doc.mIgnoreLinkEvents = true;
            doc.mIgnoreNodeEvents = true;
            mDiag.SuspendLinkRouter();

            DiagramLink link = input.GetAllLinks().Where(x => (x.Origin == input && x.Destination == this) || (x.Origin == this && x.Destination == input)).FirstOrDefault();
            // The link to this composite is cut only when the input is shared with another node.
            // The input itself is deleted only if the value is empty and it is not a flip-flop
            // symbol.
            if (link != null && connectedNodes.Count > 1)
            {
                mDiag.Links.Remove(link);
                if (setting.ValueByIndex.Count == 0 && !input.IsFlipFlopSymbol)
                {
                    mDiag.Items.Remove(input);
                }
            }

            foreach (CPSLSymbolComponent nodeToUpdate in connectedNodes)
            {
                CPSLComposite nodeToUpdateComposite = nodeToUpdate as CPSLComposite;
                if (nodeToUpdateComposite != null)
                {
                    model.OnIndexModified(nodeToUpdateComposite);
                }

                CPSLComposite_1N node = nodeToUpdate as CPSLComposite_1N;
                if (node != null)
                {
                    // A swapped 1N neighbour repeats the merge and external-input linking it does
                    // after editing, so its wiring matches the new value.
                    if (node.IsSwapped)
                    {
                        node.FindAndMergeMatchingInputs(null);
                        node.FindAndConnectLogicExtInput();
                    }
                    node.UpdateLayout();
                }
            }

            doc.mIgnoreLinkEvents = false;
            doc.mIgnoreNodeEvents = false;
            mDiag.ResumeLinkRouter(false);

            connectedNodes.Where(x => x is CPSLComposite).ToList().ForEach(x => { (x as CPSLComposite).RefreshLinks(); });
        }

        /// <summary>
        /// IsSwapped is written after the base data, so LoadFrom must read it back in that same
        /// position.
        /// </summary>
        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
            writer.Write(IsSwapped);
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
            IsSwapped = reader.ReadBoolean();
        }
    }
}
