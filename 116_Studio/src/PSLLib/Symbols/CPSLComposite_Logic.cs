/*
 * Maintains a logic-type composite node in a PSL diagram from the document setting at its own
 * cell. It creates or reuses a plain output symbol to the right of the composite. When the
 * delay-enable setting one row below is not "0", it also adds a timer and a timed output symbol,
 * links them and shifts other nodes to make room. CreateRelatedComponents and RefreshInputs lay
 * the composite out and then call BuildComplexLogic, which wires the outputs and inputs to the
 * rest of the diagram. Update re-checks the timer, flip-flops and flip-flop inputs.
 * UpdateSettingValue and RemoveInputFromValue rewrite the setting's logic item list as inputs are
 * added or dropped.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using MindFusion.Diagramming;
using IEC103DotNetDriver.File.Iec103;
using Studio.Data.Driver;
using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
    /// <summary>
    /// Composite with type id IOSYMBOLID_LOGIK. Most of its work is skipped unless the document
    /// reports the composite's cell as part of a logic group.
    /// </summary>
    public class CPSLComposite_Logic : CPSLComposite
    {
        /// <summary>
        /// Timer node at (Column, Row + 1), or null when the delay is disabled or the timer is not
        /// yet created. CreateOutputSymbol, UpdateTimer and SetTimer assign it; RemoveTimer and
        /// UpdateTimer clear it.
        /// </summary>
        private CPSLTimer mTimer;
        /// <summary>
        /// Plain output symbol at the cell given by Common.GetLogicOutputAddress. Once assigned,
        /// CreateOutputSymbol reuses it instead of searching or creating again.
        /// </summary>
        private CPSLSymbol mLogicOutput;
        /// <summary>
        /// Output symbol fed by the timer, one row below the plain output's address. It is created
        /// and removed together with mTimer.
        /// </summary>
        private CPSLSymbol mLogicOutputWithTimer;

        public CPSLComposite_Logic(Diagram diag)
            : base(diag)
        {
            m_type = IOSYMBOL.IOSYMBOLID_LOGIK;

            // Tag holds the instance itself, so reading the node's Tag yields this composite.
            Tag = this;
            return;
        }

        /// <summary>
        /// The setters are private, so both outputs are only assigned from inside this class.
        /// </summary>
        public CPSLSymbol LogicOutput { get { return mLogicOutput; } private set { mLogicOutput = value; } }

        public CPSLSymbol LogicOutputWithTimer { get { return mLogicOutputWithTimer; } private set { mLogicOutputWithTimer = value; } }

        public CPSLTimer Timer { get { return mTimer; } }

        /// <summary>
        /// Does nothing unless the composite's cell belongs to a logic group. Each output, plain or
        /// timed, is connected only when Common.GetSigAssignAddressBasedOnOutput yields a
        /// sig-assign cell for its address. After that, every input symbol in pExtSet whose
        /// connected composite is this one gets its logic output connection and its matching inputs
        /// merged.
        /// </summary>
        private void BuildComplexLogic(CODComponentSet pExtSet)
        {
            if (!(mDiag.Tag as IEC103PSLDocument).BelongsToLogicGroup(Column, Row))
                return;
            if (mLogicOutput != null)
            {
                int outputColumn, outputRow;
                if (Common.GetSigAssignAddressBasedOnOutput(mLogicOutput.Column, mLogicOutput.Row, out outputColumn, out outputRow))
                {
                    FindAndConnectSigAssign(mLogicOutput, outputColumn, outputRow);
                    FindAndConnectOutputAsInput(mLogicOutput);
                }
            }
            if (mLogicOutputWithTimer != null)
            {
                int outputColumn, outputRow;
                if (Common.GetSigAssignAddressBasedOnOutput(mLogicOutputWithTimer.Column, mLogicOutputWithTimer.Row, out outputColumn, out outputRow))
                {
                    FindAndConnectSigAssign(mLogicOutputWithTimer, outputColumn, outputRow);
                    FindAndConnectOutputAsInput(mLogicOutputWithTimer);
                }
            }
            // ToList takes a snapshot before the loop, so changes made by the connect and merge
            // calls do not alter which symbols are visited.
            foreach (var symbol in pExtSet.Where(x => (x as CPSLSymbol)?.IsInputSymbol() == true && (x as CPSLSymbol).FindConnectedComposite() == this).Cast<CPSLSymbol>().ToList())
            {
                FindAndConnectLogicOutput(symbol);
                FindAndMergeMatchingInputs(symbol);
            }
        }

        /// <summary>
        /// Rebuilds the layout only if some logic item in the setting's value has no matching input
        /// symbol among this composite's dependents. The break keeps the rebuild to at most one
        /// run, even when several items are missing. Example: items at three cell addresses and
        /// inputs at two of them cause one rebuild; inputs at all three change nothing.
        /// </summary>
        public void RefreshInputs()
        {
            if (!(mDiag.Tag as IEC103PSLDocument).GetItem(Column, Row, out SettingsDocumentItem item))
                return;
            var setting = item.Tag as AIec103Setting;
            var relCompSet = new CODComponentSet();
            GetAllDependents(relCompSet);
            foreach (var logicItem in setting.ValueByLogicItemList)
            {
                if (relCompSet.Where(x => (x as CPSLSymbol)?.IsInputSymbol() == true && (x as CPSLSymbol).GetAddress() == logicItem.CellAddress).Cast<CPSLSymbol>().FirstOrDefault() == null)
                {
                    RefreshLayout(item, ref relCompSet);
                    BuildComplexLogic(relCompSet);
                    UpdateCaption();
                    break;
                }
            }
        }

        /// <summary>
        /// Lays out related components into pExtSet, marks the composite created, then wires
        /// outputs and inputs against that same set. This means BuildComplexLogic sees a composite
        /// already marked as created.
        /// </summary>
        public override void CreateRelatedComponents(SettingsDocumentItem setting, ref CODComponentSet pExtSet, bool editMode = true)
        {
            RefreshLayout(setting, ref pExtSet);
            m_created = true;
            BuildComplexLogic(pExtSet);
        }

        /// <summary>
        /// Puts newValue into the setting's logic item list at the entry for the input's cell
        /// address. The entries are gathered into a new list, edited there, and handed to the
        /// document through SetSettingValueByLogicItemList.
        /// </summary>
        [CLSCompliant(false)]
        public override void UpdateSettingValue(AIec103Setting setting, CPSLSymbol input, LogicItem newValue)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            var logicItemList = new LogicItemList();
            logicItemList.AddRange(setting.ValueByLogicItemList);
            int idx = logicItemList.FindIndex(x => x.CellAddress == input.GetAddress());
            if (idx >= 0)
            {
                // When replacing an existing entry, its operator is carried over to newValue, so
                // the position and operator of that entry stay as they were.
                newValue.Operator = logicItemList[idx].Operator;
                logicItemList[idx] = newValue;
            }
            else
            {
                // For a new input, the operator and position come from the gate returned by
                // GetConnectedSymbolComponent called with 0. An AND gate gives AND; any other gate
                // type gives OR. If no gate is found, insertIdx stays -1 and nothing is inserted,
                // but the list is still written back.
                CPSLLinkComponent linkComp;
                CPSLSymbolComponent symComp;
                int insertIdx = -1;
                if (input.GetConnectedSymbolComponent(0, out linkComp, out symComp))
                {
                    if (symComp is CPSLGatter)
                    {
                        var gatter = symComp as CPSLGatter;
                        if (gatter.GateType == GATE_TYPE.AND)
                            newValue.Operator = LogicOperators.AND;
                        else
                            newValue.Operator = LogicOperators.OR;

                        // The new item goes right after the last list entry whose address belongs
                        // to a symbol in the gate's inLinks, which keeps that gate's inputs
                        // together. Example: list [A, B, C] with gate inputs at A and B gives
                        // insertIdx 2 and the result [A, B, new, C]. With no matching entry, or no
                        // inLinks, the item is appended at the end.
                        gatter.GetDirectlyConnectedSymbols(out CODComponentSet inLinks, out CODComponentSet outLinks);
                        if (inLinks.Count > 0)
                        {
                            var addresses = inLinks.Where(x => x is CPSLSymbol).Select(x => (x as CPSLSymbol).GetAddress()).ToList();
                            var existingItem = logicItemList.Where(x => addresses.Contains(x.CellAddress)).LastOrDefault();
                            if (existingItem != null)
                                insertIdx = logicItemList.IndexOf(existingItem) + 1;
                            else
                                insertIdx = logicItemList.Count;
                        }
                        else
                            insertIdx = logicItemList.Count;
                    }
                }
                if (insertIdx >= 0)
                    logicItemList.Insert(insertIdx, newValue);
            }

            doc.SetSettingValueByLogicItemList(setting, logicItemList);
        }

        /// <summary>
        /// Returns early, writing nothing, when the document has no item at the composite's cell.
        /// Otherwise it removes only the first entry whose cell address equals inputAddress. An
        /// unknown address leaves the list as it was, yet the list is still written back and
        /// CheckCompleteComposite still runs.
        /// </summary>
        public override void RemoveInputFromValue(string inputAddress)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            var logicItemList = new LogicItemList();
            if (!doc.GetItem(Column, Row, out SettingsDocumentItem item))
                return;

            var setting = item.Tag as AIec103Setting;
            logicItemList.AddRange(setting.ValueByLogicItemList);
            int idx = logicItemList.FindIndex(x => x.CellAddress == inputAddress);
            if (idx >= 0)
                logicItemList.RemoveAt(idx);
            
            doc.SetSettingValueByLogicItemList(setting, logicItemList);

            CheckCompleteComposite();
        }

        /// <summary>
        /// Removes the timer and timed output nodes from the diagram and clears both fields. It
        /// then calls CreateOutputSymbol with a fresh component set that is discarded, so the
        /// output side is laid out again from the current settings. If the delay-enable setting is
        /// not "0", that call creates a new timer.
        /// </summary>
        public void RemoveTimer()
        {
            if (mTimer != null)
            {
                mDiag.Nodes.Remove(mTimer);
                mTimer = null;
            }
            if (mLogicOutputWithTimer != null)
            {
                mDiag.Nodes.Remove(mLogicOutputWithTimer);
                mLogicOutputWithTimer = null;
            }
            if (((PSLDocument)mDiag.Tag).GetItem(Column, Row, out SettingsDocumentItem item))
            {
                CODComponentSet relCompSet = new CODComponentSet();
                CreateOutputSymbol(item, ref relCompSet);
            }
        }

        /// <summary>
        /// Outside a logic group the base implementation is used. Null is returned if any required
        /// document item is missing: the composite cell, the delay-enable cell at Row + 1, the
        /// logic output cell, or the timed output cell one row below it. Links for the timer branch
        /// are collected in links and created only after every node has moved, so each one is
        /// routed between final positions.
        /// </summary>
        public override CPSLSymbol CreateOutputSymbol(SettingsDocumentItem setting, ref CODComponentSet pExtSet)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            if (!doc.GetItem(Column, Row, out SettingsDocumentItem item))
                return null;

            if (!doc.BelongsToLogicGroup(Column, Row))
                return base.CreateOutputSymbol(setting, ref pExtSet);

            if (!doc.GetItem(Column, Row + 1, out SettingsDocumentItem enableDelaySetting))
                return null;

            var links = new List<CLinkDef>();

            if (!Common.GetLogicOutputAddress(Column, Row, out int outputColumn, out int outputRow))
                return null;

            if (!doc.GetItem(outputColumn, outputRow, out SettingsDocumentItem outputSetting))
                return null;

            if (!doc.GetItem(outputColumn, outputRow + 1, out SettingsDocumentItem tOutputSetting))
                return null;

            // An existing output symbol at the expected address is adopted. Otherwise a read-only
            // symbol with status defined, in cluster and active is built from the output setting
            // and added to the diagram. In both cases it is added to pExtSet, but only on this
            // first assignment.
            if (mLogicOutput == null)
            {
                var comp = GetOutputSymbol();
                var sym = comp as CPSLSymbol;
                if (sym != null && sym.Column == outputColumn && sym.Row == outputRow)
                    mLogicOutput = sym;
                else
                {
                    mLogicOutput = new CPSLSymbol(mDiag, false);
                    mLogicOutput.Create();
                    mLogicOutput.UpdateSymbol(outputSetting);
                    mLogicOutput.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
                    mLogicOutput.ReadOnly = true;

                    mDiag.Nodes.Add(mLogicOutput);
                }
                pExtSet.Add(mLogicOutput);
            }

            // Delay disabled: the output sits right of the composite, centred on its vertical
            // middle, and gets a direct link unless one exists; the timer branch is skipped.
            // Example: composite top 100, height 40 and output height 20 put the output's top at
            // 100 + 20 - 10 = 110.
            if ((enableDelaySetting.Tag as ISetting).Value == "0")
            {
                if (!mLogicOutput.IsLinkedTo(this))
                {
                    mLogicOutput.Move(GetBounds().Right + Common.GATTER_GAP_X, GetBounds().Top + (GetBounds().Height) / 2 - mLogicOutput.GetBounds().Height / 2);

                    var linkComp = new CPSLLinkComponent(mDiag)
                    {
                        Origin = this,
                        Destination = mLogicOutput,
                        OriginAnchor = 0,
                        DestinationAnchor = 0
                    };
                    mDiag.Links.Add(linkComp);

                    linkComp.Route();
                }
                return mLogicOutput;
            }

            // Delay enabled: a timer already at (Column, Row + 1) is reused, otherwise a new one
            // is created and updated. It is added to pExtSet either way, and so is the timed
            // output below.
            var timerSym = FindTimerSymbol();
            if (timerSym != null)
                mTimer = timerSym;
            else
            {
                mTimer = new CPSLTimer(mDiag, Column, Row + 1);
                mTimer.Create();
                mTimer.Update();

                mDiag.Nodes.Add(mTimer);
            }
            pExtSet.Add(mTimer);

            var timerOutSym = FindTimerOutputSymbol();
            if (timerOutSym != null)
                mLogicOutputWithTimer = timerOutSym;
            else
            {
                mLogicOutputWithTimer = new CPSLSymbol(mDiag, false);
                mLogicOutputWithTimer.Create();
                mLogicOutputWithTimer.UpdateSymbol(tOutputSetting);
                mLogicOutputWithTimer.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
                mLogicOutputWithTimer.ReadOnly = true;

                mDiag.Nodes.Add(mLogicOutputWithTimer);
            }
            pExtSet.Add(mLogicOutputWithTimer);

            // The timer is placed GATTER_GAP_Y below the composite's mid-line. UpdateDiagramNodes
            // then pushes other nodes down before any link is routed, which requires
            // mLogicOutputWithTimer to be set already. The link enters the timer at anchor 1.
            if (!mTimer.IsLinkedTo(this))
            {
                mTimer.Move(GetBounds().Right + Common.GATTER_GAP_X, GetBounds().Top + (GetBounds().Height) / 2 + Common.GATTER_GAP_Y);
                UpdateDiagramNodes();
                var linkDef = new CLinkDef()
                {
                    Origin = this,
                    Destination = mTimer,
                    OriginAnchor = 0,
                    DestinationAnchor = 1
                };
                links.Add(linkDef);
            }

            // Both outputs are placed at the same X, one gap past the timer's right edge, so they
            // line up in one column beyond it.
            var gatterX = mTimer.GetBounds().Right + Common.GATTER_GAP_X;
            if (!mLogicOutput.IsLinkedTo(this))
            {
                mLogicOutput.Move(gatterX, GetBounds().Top + (GetBounds().Height) / 2 - mLogicOutput.GetBounds().Height / 2);

                var linkDef = new CLinkDef()
                {
                    Origin = this,
                    Destination = mLogicOutput,
                    OriginAnchor = 0,
                    DestinationAnchor = 0
                };
                links.Add(linkDef);
            }

            // The timed output is centred on the timer's vertical middle and linked from the
            // timer's anchor 0.
            if (!mLogicOutputWithTimer.IsLinkedTo(mTimer))
            {
                mLogicOutputWithTimer.Move(mTimer.GetBounds().Right + Common.GATTER_GAP_X, mTimer.GetBounds().Top + mTimer.GetBounds().Height / 2 - mLogicOutputWithTimer.GetBounds().Height / 2);

                var linkDef = new CLinkDef()
                {
                    Origin = mTimer,
                    Destination = mLogicOutputWithTimer,
                    OriginAnchor = 0,
                    DestinationAnchor = 0
                };
                links.Add(linkDef);
            }
            
            if (links.Count > 0)
            {
                foreach (var linkDef in links)
                {
                    var linkComp = new CPSLLinkComponent(mDiag)
                    {
                        Origin = linkDef.Origin,
                        Destination = linkDef.Destination,
                        OriginAnchor = linkDef.OriginAnchor,
                        DestinationAnchor = linkDef.DestinationAnchor
                    };
                    mDiag.Links.Add(linkComp);

                    linkComp.Route();
                }
            }
            return mLogicOutput;
        }

        /// <summary>
        /// Requires mTimer and mLogicOutputWithTimer to be set. It acts only if some diagram node
        /// outside this composite's dependents, the timer and the timed output intersects the
        /// timer. In that case every such outside node whose bottom lies below the timer's top
        /// moves down by dy, whether it intersects or not. Example: timer height 30 and timed
        /// output height 20 give dy = GATTER_GAP_Y + 25.
        /// </summary>
        private void UpdateDiagramNodes()
        {
            CODComponentSet compSet = new CODComponentSet();
            GetAllDependents(compSet);
            compSet.Add(mTimer);
            compSet.Add(mLogicOutputWithTimer);

            var relCompSet = mDiag.Nodes.Except(compSet);
            if (relCompSet.Any(x => x.Intersects(mTimer)))
            {
                float dy = (Common.GATTER_GAP_Y + (mTimer.Bounds.Height + mLogicOutputWithTimer.Bounds.Height) / 2);
                // Links of the moved nodes go into a set, so each link is refreshed once, after
                // all moves are done.
                HashSet<DiagramLink> links = new HashSet<DiagramLink>();
                foreach(var node in relCompSet.Where(x => x.Bounds.Bottom > mTimer.Bounds.Top))
                {
                    node.Move(node.Bounds.X, node.Bounds.Y + dy);
                    foreach (var link in node.GetAllLinks())
                        links.Add(link);
                }
                foreach(var link in links)
                    link.UpdateFromPoints();
            }
        }

        /// <summary>
        /// Acts only for composites whose address is the first entry of a triple in
        /// Common.mSigAssignOutputMap, which the loop reads in steps of 3. A delay-enable value of
        /// "0" removes the timer and timed output. Any other value creates them when no timer is
        /// cached. A timer that remains is updated at the end.
        /// </summary>
        private void UpdateTimer()
        {
            var doc = mDiag.Tag as IEC103PSLDocument;

            bool isOutputSymbol = false;
            for (int i = 0; i < Common.mSigAssignOutputMap.Count; i += 3)
                if (m_address == Common.mSigAssignOutputMap[i])
                {
                    isOutputSymbol = true;
                    break;
                }

            if (!isOutputSymbol)
                return;
            
            if (!doc.GetItem(Column, Row + 1, out SettingsDocumentItem enableDelaySetting))
                return;

            if ((enableDelaySetting.Tag as ISetting).Value == "0")
            {
                if (mTimer != null)
                {
                    // Link events are suppressed on the document for the duration of both removals
                    // and switched back on afterwards.
                    doc.mIgnoreLinkEvents = true;
                    mDiag.Nodes.Remove(mTimer);
                    // The timed output may not be cached yet, so it is looked up at its address
                    // before being removed.
                    if (mLogicOutputWithTimer == null)
                        mLogicOutputWithTimer = FindTimerOutputSymbol();
                    mDiag.Nodes.Remove(mLogicOutputWithTimer);
                    mTimer = null;
                    mLogicOutputWithTimer = null;
                    doc.mIgnoreLinkEvents = false;
                }
            }
            else
            {
                // Creation happens only when no timer is cached; unlike CreateOutputSymbol, this
                // path does not search for an existing timer node. If the output address or timed
                // output item cannot be resolved, it returns with the timer added but with no
                // timed output, no links and no final Update.
                if (mTimer == null)
                {
                    mTimer = new CPSLTimer(mDiag, Column, Row + 1);
                    mTimer.Create();

                    mDiag.Nodes.Add(mTimer);

                    if (!Common.GetLogicOutputAddress(Column, Row, out int outputColumn, out int outputRow))
                        return;

                    if (!doc.GetItem(outputColumn, outputRow + 1, out SettingsDocumentItem tOutputSetting))
                        return;

                    mLogicOutputWithTimer = new CPSLSymbol(mDiag, false);
                    mLogicOutputWithTimer.Create();
                    mLogicOutputWithTimer.UpdateSymbol(tOutputSetting);
                    mLogicOutputWithTimer.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE, true);
                    mLogicOutputWithTimer.ReadOnly = true;

                    mDiag.Nodes.Add(mLogicOutputWithTimer);

                    // The timer is placed 5 units lower than in CreateOutputSymbol, then
                    // UpdateDiagramNodes shifts nearby nodes.
                    mTimer.Move(GetBounds().Right + Common.GATTER_GAP_X, GetBounds().Top + (GetBounds().Height) / 2 + Common.GATTER_GAP_Y + 5);
                    UpdateDiagramNodes();

                    var gatterX = mTimer.GetBounds().Right + Common.GATTER_GAP_X;
                    if (mLogicOutput == null)
                    {
                        var comp = GetOutputSymbol();
                        if (comp != null)
                        {
                            var sym = comp as CPSLSymbol;
                            if (sym != null && sym.Column == outputColumn && sym.Row == outputRow)
                                mLogicOutput = sym;
                        }
                    }
                    // The plain output is moved only when it already exists or can be found at the
                    // logic output address.
                    if (mLogicOutput != null)
                        mLogicOutput.Move(gatterX, GetBounds().Top + (GetBounds().Height) / 2 - mLogicOutput.GetBounds().Height / 2);
                    mLogicOutputWithTimer.Move(mTimer.GetBounds().Right + Common.GATTER_GAP_X, mTimer.GetBounds().Top + mTimer.GetBounds().Height / 2 - mLogicOutputWithTimer.GetBounds().Height / 2);

                    // Both links are added unconditionally here, because the timer and timed
                    // output were just created.
                    var links = new List<CLinkDef>();
                    var linkDef = new CLinkDef()
                    {
                        Origin = this,
                        Destination = mTimer,
                        OriginAnchor = 0,
                        DestinationAnchor = 1
                    };
                    links.Add(linkDef);

                    linkDef = new CLinkDef()
                    {
                        Origin = mTimer,
                        Destination = mLogicOutputWithTimer,
                        OriginAnchor = 0,
                        DestinationAnchor = 0
                    };
                    links.Add(linkDef);
                    
                    if (links.Count > 0)
                    {
                        foreach (var loopLinkDef in links)
                        {
                            var linkComp = new CPSLLinkComponent(mDiag)
                            {
                                Origin = loopLinkDef.Origin,
                                Destination = loopLinkDef.Destination,
                                OriginAnchor = loopLinkDef.OriginAnchor,
                                DestinationAnchor = loopLinkDef.DestinationAnchor
                            };
                            mDiag.Links.Add(linkComp);

                            linkComp.Route();
                        }
                    }
                }
            }
            if (mTimer != null)
                mTimer.Update();
        }

        /// <summary>
        /// Outside a logic group nothing happens. Otherwise the order is: the timer, then flip-flop
        /// nodes for this output, then the connection of inputs that come from flip-flops.
        /// </summary>
        public override void Update(string address)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            if (!doc.BelongsToLogicGroup(Column, Row))
                return;

            UpdateTimer();

            UpdateFlipFlops();

            UpdateCompositeInputFlipFlop();
        }

        /// <summary>
        /// Resolves the setting at the given cell address and walks its ValueByIndex. It returns
        /// the first entry that maps to a non-null item in IndexStrings_AsPossibleLogicItems. It
        /// returns null when the cell has no item or when no selected index maps to a logic item.
        /// </summary>
        private LogicItem GetAssignedLogicItem(string address)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            Common.GetColumnAndRowFromAddress(address, out int cellColumn, out int cellRow);
            if (!doc.GetItem(cellColumn, cellRow, out SettingsDocumentItem item))
                return null;

            var setting = item.Tag as AIec103Setting;
            for (int i = 0; i < setting.ValueByIndex.Count; i++)
            {
                int index = setting.ValueByIndex[i];
                var logicItem = (setting.IndexStrings_AsPossibleLogicItems())[index];
                if (logicItem != null)
                    return logicItem;
            }
            return null;
        }
        /// <summary>
        /// Works only for composites listed in Common.mSigAssignOutputMap, read as triples of
        /// output, set and reset address. Flip-flop indices are collected from three sources:
        /// forceAddFlipFlopIdx when it is non-negative; the set or reset cell's assigned item
        /// matching the first two entries of a mFlipFlopLogicMap quadruple; and any selected item
        /// of this composite matching any of the four entries. The stored index is the quadruple's
        /// start offset.
        /// </summary>
        public void UpdateFlipFlops(int forceAddFlipFlopIdx = -1)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;

            string curAddress = GetAddress();
            int itemIdx = -1;
            for (int i = 0; i < Common.mSigAssignOutputMap.Count; i += 3)
                if (Common.mSigAssignOutputMap[i] == curAddress)
                {
                    itemIdx = i;
                    break;
                }
            if (itemIdx == -1)
                return;

            // The result of GetItem is not checked here, so a composite listed in the map is
            // expected to have an item at its own cell.
            doc.GetItem(Column, Row, out SettingsDocumentItem item);
            var setting = item.Tag as AIec103Setting;

            HashSet<int> foundIndices = new HashSet<int>();

            if (forceAddFlipFlopIdx >= 0)
                foundIndices.Add(forceAddFlipFlopIdx);

            string setAddress = Common.mSigAssignOutputMap[itemIdx + 1];
            string resetAddress = Common.mSigAssignOutputMap[itemIdx + 2];
            var logicSetItem = GetAssignedLogicItem(setAddress);
            var logicResetItem = GetAssignedLogicItem(resetAddress);
            // A single break ends the whole loop. At most one index is added here: that of the
            // first quadruple matched by either the set or the reset item.
            for (int i = 0; i < Common.mFlipFlopLogicMap.Count; i += 4)
            {
                if (logicSetItem != null)
                    if (logicSetItem.CellAddress == Common.mFlipFlopLogicMap[i] || logicSetItem.CellAddress == Common.mFlipFlopLogicMap[i + 1])
                    {
                        foundIndices.Add(i);
                        break;
                    }
                if (logicResetItem != null)
                    if (logicResetItem.CellAddress == Common.mFlipFlopLogicMap[i] || logicResetItem.CellAddress == Common.mFlipFlopLogicMap[i + 1])
                    {
                        foundIndices.Add(i);
                        break;
                    }
            }

            var logicItemList = setting.IndexStrings_AsPossibleLogicItems();
            for (int i = 0; i < setting.ValueByIndex.Count; i++)
            {
                int index = setting.ValueByIndex[i];
                var logicItem = logicItemList[index];
                if (logicItem == null)
                    continue;
                for (int j = 0; j < Common.mFlipFlopLogicMap.Count; j += 4)
                {
                    if (logicItem.CellAddress == Common.mFlipFlopLogicMap[j] || logicItem.CellAddress == Common.mFlipFlopLogicMap[j + 1]
                        || logicItem.CellAddress == Common.mFlipFlopLogicMap[j + 2] || logicItem.CellAddress == Common.mFlipFlopLogicMap[j + 3])
                    {
                        foundIndices.Add(j);
                    }
                }
            }

            // New flip-flops are placed in a row that starts right of the composite's bounding
            // rect, leaving room for two gaps and one node width. Each new one moves X on by its
            // width plus two node widths and three gaps. A flip-flop already present with the same
            // index stays where it is.
            var bounds = GetBoundingRectOfComposite();
            PointF loc = bounds.Location;
            loc.X = bounds.Right + 2 * Common.GATTER_GAP_X + CPSLSymbol.NodeWidth;
            
            foreach (int flipFlopIdx in foundIndices)
            {
                var symbol = mDiag.Nodes.Where(x => x is CPSLFlipFlop && (x as CPSLFlipFlop).GetFlipFlopIdx() == flipFlopIdx).Cast<CPSLFlipFlop>().FirstOrDefault();
                if (symbol == null)
                {
                    symbol = new CPSLFlipFlop(mDiag, flipFlopIdx);
                    symbol.Create();
                    symbol.Move(loc.X, loc.Y);
                    mDiag.Nodes.Add(symbol);
                    CODComponentSet relCompSet = new CODComponentSet();
                    symbol.CreateRelatedComponents(flipFlopIdx, ref relCompSet);
                    // The new flip-flop's related components are checked with
                    // CPSLModel.CheckInsertBounds against the top-left of the current content
                    // bounds, then the flip-flop's links are refreshed.
                    CPSLModel model = new CPSLModel(mDiag);
                    var rect = model.GetContentBounds();
                    model.CheckInsertBounds(relCompSet, rect.Location);
                    symbol.RefreshLinks();
                    loc.X += symbol.GetBounds().Width + 2 * CPSLSymbol.NodeWidth + 3 * Common.GATTER_GAP_X;
                }
            }
        }

        /// <summary>
        /// Collects the distinct cell addresses of this composite's selected logic items. For each
        /// address listed anywhere in Common.mFlipFlopLogicMap, it finds the first flip-flop with a
        /// symbol connected at that address and passes that symbol to FindAndConnectToFlipFlop.
        /// Addresses not in the map, or with no such flip-flop, are skipped.
        /// </summary>
        public void UpdateCompositeInputFlipFlop()
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            if (!doc.GetItem(Column, Row, out SettingsDocumentItem item))
                return;

            var setting = item.Tag as AIec103Setting;
            var logicItemList = setting.IndexStrings_AsPossibleLogicItems();
            var addrCollection = new HashSet<string>();
            for (int i = 0; i < setting.ValueByIndex.Count; i++)
            {
                int index = setting.ValueByIndex[i];
                var logicItem = logicItemList[index];
                if (logicItem == null)
                    continue;
                addrCollection.Add(logicItem.CellAddress);
            }
            foreach (var inputAddr in addrCollection)
            {
                if (Common.mFlipFlopLogicMap.Contains(inputAddr))
                {
                    var flipFlop = mDiag.Nodes.Where(x => x is CPSLFlipFlop && (x as CPSLFlipFlop).GetConnectedSymbol(inputAddr) != null).Cast<CPSLFlipFlop>().FirstOrDefault();
                    if (flipFlop != null)
                    {
                        var compSym = flipFlop.GetConnectedSymbol(inputAddr);
                        if (compSym != null)
                            FindAndConnectToFlipFlop((CPSLSymbol)compSym);
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the composite's cell has a document item, belongs to a logic group,
        /// and the address parses to this column and one of the rows Row to Row + 3. Example: for a
        /// composite at row 10, rows 10 to 13 in the same column are included; row 14 or another
        /// column is not.
        /// </summary>
        public bool SymbolIncluded(string address)
        {
            var doc = mDiag.Tag as IEC103PSLDocument;
            if (!doc.GetItem(Column, Row, out SettingsDocumentItem setting) || setting == null)
                return false;

            if (!doc.BelongsToLogicGroup(Column, Row))
                return false;

            if (!Common.GetColumnAndRowFromAddress(address, out int column, out int row))
                return false;
            if (Column == column)
                if (Row == row
                    || Row + 1 == row
                    || Row + 2 == row
                    || Row + 3 == row)
                    return true;
            return false;
        }

        /// <summary>
        /// Only replaces the cached reference; the node is neither added to the diagram nor linked
        /// here.
        /// </summary>
        public void SetTimer(CPSLTimer timer)
        {
            mTimer = timer;
        }

        /// <summary>
        /// Returns the first timer node at (Column, Row + 1), or null.
        /// </summary>
        private CPSLTimer FindTimerSymbol()
        {
            return mDiag.Nodes.Where(x => x is CPSLTimer && (x as CPSLTimer).Column == Column && (x as CPSLTimer).Row == Row + 1).Cast<CPSLTimer>().FirstOrDefault();
        }

        /// <summary>
        /// Returns the first non-input symbol one row below the logic output address, or null.
        /// </summary>
        private CPSLSymbol FindTimerOutputSymbol()
        {
            Common.GetLogicOutputAddress(Column, Row, out int column, out int row);
            ++row;
            return mDiag.Nodes.Where(x => x is CPSLSymbol && !(x as CPSLSymbol).IsInputSymbol() && (x as CPSLSymbol).Column == column && (x as CPSLSymbol).Row == row).Cast<CPSLSymbol>().FirstOrDefault();
        }

        /// <summary>
        /// No state of this class is written here; the three cached node fields are not part of
        /// what SaveTo and LoadFrom handle.
        /// </summary>
        protected override void SaveTo(BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
        }
    }
}
