using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;

using MindFusion.Diagramming;
using IEC103DotNetDriver.File.Iec103;

using Melrovex.Globalization;
using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents;
using IEC103DotNetDriver;

namespace PSLLib.Symbols
{
    public class CPSLComposite : CPSLGatter
    {
        /// <summary>
        /// CPSLComposite Constructor
        /// This method is called only internally and from the repository (for linkage)
        /// </summary>
        /// <param name="diag">Pointer to the diagram</param>
        public CPSLComposite(Diagram diag)
            : base(diag)
        {
            Tag = this;
            m_index = -1;
            m_GatterType = GATE_TYPE.OR;

            // A new composite starts active but uninitialized until its layout is built from the
            // settings.
            m_status = SYMSTATUS.SYMSTATUS_ACTIVE | SYMSTATUS.SYMSTATUS_UNINITIALIZED;
        }

        /// <summary>
        /// Shows the component's properties and hides the all other properties.
        /// </summary>
        public override void ShowProperties()
        {
            if (GetStatus(SYMSTATUS.SYMSTATUS_READONLY))
            {
                MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisSymbolIsReadOnly"), LanguageResources.GetString("PSL_EDITOR_Caption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                PSLDocument pslDoc = (PSLDocument) mDiag.Tag;

                CPSLComposite comp = this.Tag as CPSLComposite;
                if (comp != null)
                {
                    SettingsDocumentItem newSetting;
                    // When the edit dialog is cancelled or fails, the diagram is left as it was.
                    if (!pslDoc.EditItem(comp.Column, comp.Row, out newSetting, true))
                    {
                        return;
                    }

                    pslDoc.UpdateItem(newSetting, false);
                }
            }
        }

        public override void SetStatusFlags(SYMSTATUS flags)
        {
            m_status = flags;
            // Output components mirror the composite's flags, so they are refreshed right after
            // the flags change.
            UpdateOutputComponentStatus();
        }

        /// <summary>
        /// Checks rather a composite is complete and defined.
        /// </summary>
        public void CheckCompleteComposite()
        {
            CODComponentSet deps = new CODComponentSet();
            GetAllDependents(deps);

            int badInput = 0;
            foreach (DiagramNode comp in deps)
            {
                CPSLSymbol sym = comp.Tag as CPSLSymbol;
                if (sym != null)
                {
                    // A symbol counts as out of cluster only when both its column and its row
                    // differ from this composite's; a match on either one keeps it inside.
                    bool isOutOfCluster = !sym.IsInputSymbol() && sym.Column != Column && sym.Row != Row;
                    if (sym.IsInputSymbol() || isOutOfCluster)
                    {
                        badInput++;
                        // Only input symbols are asked to refresh their status against this
                        // composite; out-of-cluster symbols are counted but left untouched.
                        if (sym.IsInputSymbol()) sym.RefreshStatus(this, true);
                    }
                }
            }

            bool foundBadInput = badInput > 0;

            // The flag is set when no bad input was found, so SYMSTATUS_BADINPUT being set here
            // means every dependent passed the check above.
            SetStatus(SYMSTATUS.SYMSTATUS_BADINPUT, !foundBadInput);
            SetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER, true);
            // An index of -1, the value the constructor assigns, marks the composite as not yet
            // bound to a logic setting.
            SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, !(m_index == -1));

            CPSLSymbol pTail = GetOutputSymbol() as CPSLSymbol;
            if (pTail != null)
            {
                pTail.UpdateStatus(this);
                pTail.SetStatus(SYMSTATUS.SYMSTATUS_DEFINED, true);
            }
        }

        public bool IsReadOnly()
        {
            return GetStatus(SYMSTATUS.SYMSTATUS_READONLY);
        }

        /// <summary>
        /// This function repositions the output juncions element depending
        /// on its type (logical input or output)
        /// </summary>
        /// <remarks>
        /// This function is different from the function 'MoveTo(int x, int y)'
        /// because the sig. ass. works from right top coord(MacroTab Position)
        /// but the negator, CPSLComposite_Complex much from left center
        /// </remarks>
        public virtual void UpdateLayout()
        {
            PointF center = GetCenter();
            CPSLSymbolComponent fol = GetOutputSymbol();

            // Only an output symbol carrying the same address as this composite is moved.
            if (fol != null && fol.GetAddress() == GetAddress())
            {
                float pos_x;
                // With no rotation the output symbol sits to the right of the gate; when rotated
                // it is placed to the left, its own width plus the gap away from the gate's left
                // edge.
                if (fol.RotationAngle == 0)
                {
                    pos_x = Bounds.Right + Common.GATTER_GAP_X;
                }
                else
                {
                    pos_x = Bounds.X - Common.GATTER_GAP_X - fol.Bounds.Width;
                }
                // The output symbol is centred vertically on the gate; for a gate centre at y 100
                // and a symbol height of 20 its top goes to 90.
                float pos_y = center.Y - (fol.Bounds.Height / 2.0f);
                fol.Move(pos_x, pos_y);
            }
        }

        /// <summary>
        /// This function updates all related components once the gatter have
        /// been validated.
        /// </summary>
        /// <remarks>
        /// Updates are limited to the components inside the column/row scope.
        /// </remarks>
        public virtual void CreateRelatedComponents(SettingsDocumentItem setting, ref CODComponentSet pExtSet, bool editMode = true)
        { }

        public void RefreshLayout(SettingsDocumentItem setting, ref CODComponentSet pExtSet)
        {
            PSLDocument pslDoc = (PSLDocument) mDiag.Tag;

            // Link routing is suspended while the tree of controls is rebuilt, so links are not
            // rerouted for every intermediate position; it is resumed even when the model yields
            // no tree.
            mDiag.SuspendLinkRouter();

            CPSLLogicTree tree = new CPSLLogicTree();
            if (CPSLTreeTools.FillTreeFromDModel(pslDoc, Column, Row, tree) > 0)
            {
                CPSLLogicTree.PSLNODE root = tree.Build();
                if (root != null)
                {
                    PointF pos = new PointF(0.0f, 0.0f);
                    CPSLTreeTools.LayoutTree(ref root, pos);

                    PointF old_pos = new PointF(this.GetBounds().Left, this.GetBounds().Top);
                    // The tree is laid out from the origin and then shifted by this offset, so its
                    // top-left lands on the composite's current top-left; for example a composite
                    // at (120, 40) with a root at (0, 0) gives an offset of (120, 40).
                    SizeF off = new SizeF(old_pos.X - root.pos.left, old_pos.Y - root.pos.top);

                    CPSLTreeTools.OffsetTree(ref root, off);
                  
                    CPSLTreeTools.CenterGatter(ref root);

                    CreateControlsForTree(setting, root, ref pExtSet);

                    // Any root operator other than logic AND is treated as OR.
                    m_GatterType = (root.value == CPSLLogicTree.GATTER_AND) ? GATE_TYPE.AND : GATE_TYPE.OR;

                    SetText(GetCaption());
                    CreateOutputSymbol(setting, ref pExtSet);
                }
            }

            mDiag.ResumeLinkRouter(false);
        }

        /// <summary>
        /// Finds and returns the bounding rectangle of all elements of a composite
        /// </summary>
        public RectangleF GetBoundingRectOfComposite()
        {
			CODComponentSet ComponentSet = new CODComponentSet();
            GetAllDependents(ComponentSet);

            // An empty composite returns an empty rectangle at the origin rather than failing on
            // the first element.
            if (ComponentSet.Count < 1) return new RectangleF(0,0,0,0);

            RectangleF rect = ComponentSet[0].Bounds;

            for (int i = 1; i < ComponentSet.Count; i++)
            {
                rect = RectangleF.Union(rect, ComponentSet[i].Bounds);
            }

            return rect;
        }

        public bool HasInputComponents(bool ignoreGatter)
        {
            CODComponentSet connections = new CODComponentSet();
            GetAllDependents(connections);
            for (int i = 0; i < connections.Count; i++)
            {
                CPSLSymbol sym = connections[i] as CPSLSymbol;
                if (sym != null)
                {
                    // Any input symbol counts; gates count only when ignoreGatter is false.
                    if (sym.IsInputSymbol()) return true;
                }
                else if (connections[i] is CPSLGatter)
                {
                    if (!ignoreGatter) return true;
                }
            }
            return false;
        }

        /// <summary>
        /// This function check if this composite equal to any other one in the diagram. It checks the logic label and
        /// complete logic evaluation of the symbols inside it.
        /// </summary>
        public bool IsEqualToDModelLogik(int index, int column, int row, PSLDocument doc)
        {
            // Composites with different indices are never equal, so the tree work below is
            // skipped.
            if (m_index != index) return false;

            CPSLLogicTree docTree = new CPSLLogicTree();
            CPSLTreeTools.FillTreeFromDModel(doc, column, row, docTree);

            CPSLLogicTree tree = new CPSLLogicTree();

            List<CPSLLogicTree.LOG_OPERAND> temp = new List<CPSLLogicTree.LOG_OPERAND>();

            CPSLLogicTree.PSLNODE root = BuildLogicTree();
            root.value = (m_GatterType == GATE_TYPE.AND) ? CPSLLogicTree.GATTER_AND : CPSLLogicTree.GATTER_OR;
            // A root without children gives an empty operand list, which only matches an empty
            // device model tree.
            if (root.child != null) tree.Solve(root, ref temp);

            List<CPSLLogicTree.LOG_OPERAND> tree_vec = docTree.GetBuffer();

            /// Align both vectors
            CPSLLogicTree.SortOpVec(tree_vec, true);
            // Both operand lists are sorted the same way so they can be compared position by
            // position regardless of original order.
            CPSLLogicTree.SortOpVec(temp, true);

            /// Validate vector size
            if (tree_vec.Count != temp.Count) return false;

            /// Compare elements
            for (int i = 0; i < tree_vec.Count; i++)
            {
                if (tree_vec[i].value != temp[i].value || tree_vec[i].operation != temp[i].operation)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// This function builds a logic tree with the current values from the symbol
        /// </summary>
        private CPSLLogicTree.PSLNODE BuildLogicTree()
        {
            CPSLLogicTree.PSLNODE root = new CPSLLogicTree.PSLNODE((m_GatterType == GATE_TYPE.AND) ? CPSLLogicTree.GATTER_AND : CPSLLogicTree.GATTER_OR, null, null);
            try
            {
                CPSLTreeTools.BuildLogicTree(root, this, null);
                // After building, the root value holds the index and no longer the gate operator;
                // callers that need the operator set it again.
                root.value = m_index;
            }
            catch
            {
                // safety net if something went wrong
                return null;
            }
            return root;
        }
        #region Update Attached Symbols

        /// <summary>
        /// This (virtual) function sets the designated setting address to IDLE.
        /// If the input was used in a latch, the function deletes every related latch that exist.
        /// This function will be triggered by a change in the Name/Address Table.
        /// </summary>
        /// <remarks>
        /// The usage of recursion is recommended, but keep in mind that recursion can't stay long is there is no end.
        /// </remarks>
        /// <param name="setting">The object of the current setting.</param>
        /// <param name="input">Input that its Setting Address should be set to IDLE</param>
        /// <param name="newValue"> New value ACT_U</param>
        [CLSCompliant(false)]
        public virtual void UpdateSettingValue(AIec103Setting setting, CPSLSymbol input, LogicItem newValue)
        { }

        /// <summary>
        /// This (virtual) function removes the input that has been deleted from the Name/Address Table from the related setting address value.
        /// The setting's rule: "ACT_U" => ....
        /// So for the example we have "BI01+BI02" and we want to remove the "BI02" then the result is "BI01"
        /// </summary>
        /// <remarks>
        /// The usage of recursion is recommended, but keep in mind that recursion can't stay long is there is no end.
        /// </remarks>
        /// <param name="inputAddress">The address that has been deleted from the Name/Address Table</param>
        public virtual void RemoveInputFromValue(string inputAddress)
        { }

        /// <summary>
        /// This (virtual) function updates the address name.
        /// It is used by the Name/Address Table when there is change in the name.
        /// The Complex-Logic-components must update their labels / text accordingly.
        /// </summary>
        /// <remarks>
        /// The usage of recursion is recommended, but keep in mind that recursion can't stay long is there is no end.
        /// </remarks>
        /// <param name="address">The address that is updated in the Name/Address Table</param>
        public virtual void Update(String address)
        { }
        #endregion

        #region Connections

        /// <summary>
        /// This function make very basic connection between two CPSLSymbolComponent/CPSLGatter,
        /// so first it finds the linked gatter to the origin than creates CPSLLinkComponent
        /// between it and the destination.
        /// </summary>
        /// <param name="origin"> origin CPSLSymbolComponent/CPSLGatter (one out port)</param>
        /// <param name="destination">destination CPSLSymbolComponent/CPSLGatter (any port)</param>
        /// <param name="removeOrigin">if this param is false then the origin will not removed from
        /// the diagram (it used when we connected directly between two CPSLSymbolComponent objects)</param>
        protected void LinkComplexLogicComponents(CPSLSymbolComponent origin, CPSLSymbolComponent destination, bool removeOrigin = true, bool useDestinationInputPort = false)
        {
            PSLDocument doc = mDiag.Tag as PSLDocument;

            CPSLGatter originGatter = null;
            int originAnchor = -1;

            CPSLGatter tempGatter = origin as CPSLGatter;
            CPSLSymbol tempSymbol;
            if (tempGatter != null)
            {
                originGatter = tempGatter;
            }
            else
            {
                tempSymbol = origin as CPSLSymbol;
                if (tempSymbol != null)
                    originGatter = tempSymbol.GetConnectedGate();
            }

            tempSymbol = destination as CPSLSymbol;
            if (tempSymbol != null)
            {
                if (useDestinationInputPort)
                    tempSymbol.AddInputPort();
                else
                    tempSymbol.AddOutputPort(true);
            }

            CPSLLinkComponent lnk = new CPSLLinkComponent(mDiag);
            if (removeOrigin)
            {
                // we don't know the right kind of linkage - origin is a
                // symbol or it is not.. we address both...
                lnk.Origin = originGatter;
                // The anchor is read before the origin node is removed further down, because
                // removing the node also drops its links and the anchor could no longer be read.
                originAnchor = origin.GetAllLinks()[0].OriginAnchor;
            }
            else
            {
                tempSymbol = origin as CPSLSymbol;
                if (tempSymbol != null)
                {
                    tempSymbol.AddInputPort();
                    lnk.Origin = origin as CPSLSymbol;
                }
                else
                    lnk.Origin = originGatter;
                // The last anchor point of the origin's pattern is used, which is the port just
                // added by AddInputPort when the origin is a symbol.
                originAnchor = origin.AnchorPattern.Points.Count - 1;
            }
            lnk.Destination = destination;
            lnk.DestinationAnchor = destination.AnchorPattern.Points.Count - 1;

            // try to supress painting >> double linkage may occur
            mDiag.SuspendLinkRouter();

            // Link and node events are muted while the origin is removed so the document does not
            // react to the links that disappear with it.
            doc.mIgnoreLinkEvents = true;
            if (removeOrigin)
            {
                mDiag.Nodes.Remove(origin);
            }
            doc.mIgnoreLinkEvents = false;

            // OriginAnchor is assigned again after the removal, since setting Origin earlier may
            // have replaced the value taken from the old link.
            lnk.OriginAnchor = originAnchor;
            mDiag.Links.Add(lnk);
            destination.RefreshLinks();

            mDiag.ResumeLinkRouter(false);

        }
        #endregion

        #region Complex Logic Linking

        /// <summary>
        /// This function find the signal assignment related to the (input) logic output
        /// and links the logic output to the composite of the found signal assignment.
        /// </summary>
        /// <param name="logicOutput">The logic output that need to be connected</param>
        /// <param name="sigAssignCol">The column of the sigAssignment (that we need to find)</param>
        /// <param name="sigAssignRow">The row of the sigAssignment (that we need to find)</param>
        protected void FindAndConnectSigAssign(CPSLSymbol logicOutput, int sigAssignCol, int sigAssignRow)
        {
            // The signal assignment is found by its column and row alone; with several matches
            // only the first one in node order is linked.
            CPSLComposite_1N relatedSignalAssignmentComp = mDiag.Nodes.Where(x => (x as CPSLComposite_1N) != null && (x as CPSLComposite_1N).Column == sigAssignCol && (x as CPSLComposite_1N).Row == sigAssignRow).Cast<CPSLComposite_1N>().FirstOrDefault();
            PSLDocument doc = mDiag.Tag as PSLDocument;

            if (relatedSignalAssignmentComp != null)
            {
                CPSLSymbolComponent assignmentFol = relatedSignalAssignmentComp.GetInputComponent(0);

                if (assignmentFol != null)
                {
                    CPSLSymbol assignmentFolSymbol = assignmentFol as CPSLSymbol;
                    if (assignmentFolSymbol != null)
                    {
                        doc.mIgnoreLinkEvents = true;
                        CPSLSymbolComponent relatedSigAssign_out = relatedSignalAssignmentComp.GetOutputSymbol();
                        // The old output symbol of the signal assignment is removed first, because
                        // the logic output takes its place as the link target.
                        if (relatedSigAssign_out != null)
                            mDiag.Items.Remove(relatedSigAssign_out);

                        // need to connect the logic output directly to the composite before sig. ass.
                        // cause what happen is delete the first composite then the logic output and
                        // the signal assignment remains unconnected
                        LinkComplexLogicComponents(relatedSignalAssignmentComp, logicOutput, false);
                        relatedSignalAssignmentComp.Move(logicOutput.Bounds.X + logicOutput.Bounds.Width + Common.GATTER_GAP_X, logicOutput.Bounds.Y);
                        assignmentFolSymbol.Move(relatedSignalAssignmentComp.Bounds.X + relatedSignalAssignmentComp.Bounds.Width + Common.GATTER_GAP_X, relatedSignalAssignmentComp.Bounds.Y);

                        assignmentFolSymbol.RefreshLinks();
                        relatedSignalAssignmentComp.RefreshLinks();
                        doc.mIgnoreLinkEvents = false;
                    }
                }
            }
        }

        /// <summary>
        /// This function find the logic output related to the (input) signal assignment
        /// and links the signal assignment composite to the found logic output.
        /// </summary>
        /// <param name="input">The signal assignment input component that need to be connected</param>
        public void FindAndConnectLogicOutput(CPSLSymbol input)
        {
            int dummy1;
            int dummy2;

            // The two out values are not used; the call only decides whether this column and row
            // map to a logic address at all.
            if (input != null && Common.GetLogicAddressBasedOnOutput(input.Column, input.Row, out dummy1, out dummy2))
            {
                // Only non-input symbols at the same column and row qualify, so the match is the
                // logic output itself and never another input with that address.
                DiagramNode relatedLogicOutput = mDiag.Nodes.Where(x => (x as CPSLSymbol) != null && !(x as CPSLSymbol).IsInputSymbol() && (x as CPSLSymbol).Column == input.Column && (x as CPSLSymbol).Row == input.Row).FirstOrDefault();
                if (relatedLogicOutput != null)
                {
                    CPSLSymbol relatedLogicOut = relatedLogicOutput as CPSLSymbol;
                    if (relatedLogicOut != null)
                    {
                        LinkComplexLogicComponents(input, relatedLogicOut);
                    }
                }
            }
        }

        /// <summary>
        /// This function finds the flip flop with address =0 related to the (input) symbol
        /// and links the flip flop composite to the found flip flop.
        /// Usally called from the signal assignment or result out composite.
        /// </summary>
        /// <param name="flipflopSymbol">The flip flop symbol that need to be connected</param>
        public void FindAndConnectToFlipFlop(CPSLSymbol flipflopSymbol)
        {
            DiagramNode flipflopInput = null;
            CPSLSymbolComponent inputComponent = null;
            int index;
            PSLDocument pslDoc = mDiag.Tag as PSLDocument;

            pslDoc.mIgnoreLinkEvents = true;
            pslDoc.mIgnoreNodeEvents = true;

            // First try to find 1 input port
            index = GetConnectedInput(flipflopSymbol.GetAddress());
            // -1 means this composite has no input port bound to the flip-flop's address, so the
            // search moves down one level to the composites feeding its ports.
            if (index == -1)
            {
                // Then find input component related to signal assigement.
                for (int i = 0; i < GetNumPorts(); i++)
                {
                    CPSLSymbolComponent parent = GetInputComponent(i);
                    if (parent != null)
                    {
                        index = parent.GetConnectedInput(flipflopSymbol.GetAddress());
                        if (index >= 0)
                        {
                            CPSLLinkComponent link;
                            CPSLSymbolComponent compNode;
                            if (parent.GetConnectedSymbolComponent(index, out link, out compNode))
                            {
                                // The parent composite becomes the link target, and index now
                                // refers to a port of that parent rather than of this composite.
                                flipflopInput = parent;
                                inputComponent = compNode;
                                break;
                            }
                        }
                    }
                }
            }
            else
            {
                flipflopInput = this;
                CPSLSymbolComponent temp;
                CPSLLinkComponent inputLink;
                if (GetConnectedSymbolComponent(index, out inputLink, out temp))
                    inputComponent = temp;
            }

            // When no port anywhere matches the address, the event flags must be reset before
            // returning, or the document would keep ignoring link and node events.
            if (flipflopInput == null)
            {
                pslDoc.mIgnoreNodeEvents = false;
                pslDoc.mIgnoreLinkEvents = false;
                return;
            }

            Dictionary<DiagramNode, int> gatesAnchorsToRestore = null;
            if (inputComponent != null)
            {
                // The gate anchors are collected before the old input node is removed, because
                // removing it also drops the links they are read from.
                gatesAnchorsToRestore = GetGatesAnchorsToRestore(inputComponent as CPSLSymbol, this);
                mDiag.Nodes.Remove(inputComponent);
            }

            // A flip-flop symbol without an output port would have no anchor for the new link, so
            // one is added on demand.
            if (flipflopSymbol.GetOutputNumPorts() == 0)
                flipflopSymbol.AddOutputPort(true);

            CPSLLinkComponent lnk = new CPSLLinkComponent(mDiag);
            lnk.Origin = flipflopSymbol;
            lnk.Destination = flipflopInput;
            lnk.OriginAnchor = flipflopSymbol.GetOutputPortIdx();
            // The destination anchor is the port index found above, either on this composite or on
            // the parent that owns the matching input.
            lnk.DestinationAnchor = index;

            mDiag.SuspendLinkRouter();

            mDiag.Links.Add(lnk);

            pslDoc.mIgnoreNodeEvents = false;
            pslDoc.mIgnoreLinkEvents = false;

            mDiag.ResumeLinkRouter(false);

            RefreshLinks();

            // Links from other gates to the removed input are rebuilt on the flip-flop symbol so
            // those gates stay connected.
            if (gatesAnchorsToRestore != null)
            {
                RestoreLinksToGates(gatesAnchorsToRestore, flipflopSymbol, false);
            }
        }

        /// <summary>
        /// This function links an input to a related input.
        /// First connect the the same input with isFlipFlopInput true (if exist).
        /// Then connect the same input with isFlipFlopInput false (if exist).
        /// </summary>
        /// <param name="input">The input that need to be connected</param>
        /// <param name="isSwapped">Is the Sig. Ass. is swapped, this parameter is helping to find the right FlipFlopInput</param>
        public void FindAndConnectExtInput(CPSLSymbol input, bool isSwapped)
        {
            // Only inputs at the same column and row belonging to another signal assignment with
            // the same swap state are considered; the first match is merged into the given input.
            CPSLSymbol flipFlopInput = mDiag.Nodes.Where(x => x is CPSLSymbol &&
                (x as CPSLSymbol).FindConnectedComposite() is CPSLComposite_1N &&
                ((x as CPSLSymbol).FindConnectedComposite() as CPSLComposite_1N).IsSwapped == isSwapped &&
                (x as CPSLSymbol).FindConnectedComposite() != this && (x as CPSLSymbol).IsInputSymbol() && (x as CPSLSymbol).Column == input.Column &&
                (x as CPSLSymbol).Row == input.Row).Cast<CPSLSymbol>().FirstOrDefault();

            if (flipFlopInput != null)
                LinkComplexLogicComponents(input, flipFlopInput);

            CPSLSymbol sameInput = mDiag.Nodes.Where(x => x is CPSLSymbol && (x as CPSLSymbol).IsFlipFlopInput == true &&
                (x as CPSLSymbol).Column == input.Column &&
                (x as CPSLSymbol).Row == input.Row).Cast<CPSLSymbol>().FirstOrDefault();

            // The check against the input itself avoids linking a symbol to itself and then
            // removing it as origin.
            if (sameInput != null && input != sameInput)
                LinkComplexLogicComponents(input, sameInput);
        }

        /// <summary>
        /// This function connects CPSLComposite with similar CPSLComposite.
        /// That happen in a conflict - there is a symbol that used by two (or more) CPSLComposite(s), but we want
        /// somehow to get rid of that conflict and use only single CPSLSymbol for all the Composites
        /// </summary>
        /// <param name="output">The output that need to be connected</param>
        public void FindAndConnectOutputAsInput(CPSLSymbol output)
        {
            // Every input elsewhere that refers to this output's column and row is replaced by a
            // link from the output, so one symbol serves all composites.
            List<CPSLSymbol> sameOutput = mDiag.Nodes.Where(x => x is CPSLSymbol && (x as CPSLSymbol).FindConnectedComposite() != this &&
                (x as CPSLSymbol).IsInputSymbol() && (x as CPSLSymbol).Column == output.Column &&
                (x as CPSLSymbol).Row == output.Row).Cast<CPSLSymbol>().ToList();

            if (sameOutput.Count > 0)
            {
                for (int i = 0; i < sameOutput.Count; i++)
                {
                    LinkComplexLogicComponents(sameOutput[i], output);
                }
            }
        }

        /// <summary>
        /// This function find rather is there another same input that belong to different Sig. Ass.comp.
        /// If it finds that, it will link the input(s) to one input that belong to Sig. Ass.comp. and move all related links
        /// to it.
        /// In case there is existing FlipFlopInput connection to input(s), the link will moved to the normal input (FlipFlopInput=false).
        /// </summary>
        /// <returns>if true the function force refresh layout.</returns>
        public bool FindAndMergeMatchingInputs(CPSLSymbol input = null)
        {
            if (input == null)
            {
                CPSLComposite_1N compTest = this as CPSLComposite_1N;
                if (compTest != null)
                {
                    input = compTest.GetInputComponent(0) as CPSLSymbol;
                }
            }

            bool isRefreshed = false;

            if (input != null)
            {
                List<CPSLSymbol> sameInputs = mDiag.Nodes.Where(x => x is CPSLSymbol &&
                    ((x as CPSLSymbol).FindConnectedComposite() is CPSLComposite_1N || (x as CPSLSymbol).FindConnectedComposite() is CPSLComposite_Logic) &&
                    (x as CPSLSymbol).IsInputSymbol() && (x as CPSLSymbol).Column == input.Column &&
                    (x as CPSLSymbol).Row == input.Row).Cast<CPSLSymbol>().ToList();

                // Merging only makes sense when at least two symbols share the column and row; a
                // single match leaves the diagram unchanged.
                if (sameInputs.Count > 1)
                {
                    // A signal-assignment input is preferred as the survivor; otherwise any input
                    // owned by another composite is used, and if neither exists nothing is merged.
                    CPSLSymbol sigAssInput = sameInputs.Where(x => x.IsSignalAssignmentInput).FirstOrDefault();
                    if (sigAssInput == null)
                        sigAssInput = sameInputs.Where(x => x.FindConnectedComposite() != this).FirstOrDefault();

                    if (sigAssInput == null)
                        return isRefreshed;

                    CPSLComposite composite = sigAssInput.FindConnectedComposite();

                    for (int i = 0; i < sameInputs.Count; i++)
                    {
                        if (sameInputs[i] != sigAssInput)
                        {
                            // This list is built but not used further in the loop.
                            List<DiagramNode> gates = sameInputs[i].GetDirectlyConnectedComponents().Where(x => x is CPSLGatter && x != composite).ToList();
                            // The anchors must be collected before LinkComplexLogicComponents
                            // removes the duplicate input, since its links go with it.
                            Dictionary<DiagramNode, int> gatesAnchorsToRestore = GetGatesAnchorsToRestore(sameInputs[i], composite);

                            bool useDestinationInputPort = ShouldUseDestinationInputPort(composite, sameInputs[i], sigAssInput);
                            LinkComplexLogicComponents(sameInputs[i], sigAssInput, true, useDestinationInputPort);
                            RestoreLinksToGates(gatesAnchorsToRestore, sigAssInput, useDestinationInputPort);
                        }
                    }
                    isRefreshed = true;
                }
            }

            return isRefreshed;
        }

        /// <summary>
        /// We looking for links from the (input) symbol to gates with index different from '-1'.
        /// The function returns the gates and there anchors in a dictionary.
        /// </summary>
        /// <param name="input">The symbol for which we are looking gates with couple the links between</param>
        /// <returns>A Dictionary with the key = Gatter and the value = it anchors index</returns>
        private Dictionary<DiagramNode, int> GetGatesAnchorsToRestore(CPSLSymbol input, CPSLComposite composite)
        {
            List<DiagramNode> gates = input.GetDirectlyConnectedComponents().Where(x => x is CPSLGatter && x != composite).ToList();
            Dictionary<DiagramNode, int> gatesAnchorsToRestore = new Dictionary<DiagramNode, int>();

            if (gates.Count > 0)
            {
                foreach (DiagramNode gate in gates)
                {
                    DiagramLink link = gate.GetAllLinks().Where(x => x.Origin == input || x.Destination == input).FirstOrDefault();
                    if (link != null)
                    {
                        // The stored anchor is the one on the gate's side of the link, so the
                        // restored link can reattach to the same gate port.
                        gatesAnchorsToRestore.Add(gate, link.Origin == gate ? link.OriginAnchor : link.DestinationAnchor);
                    }
                }
            }

            return gatesAnchorsToRestore;
        }

        /// <summary>
        /// This function adds links between related gatters and input symbol that using only the anchors index
        /// and NOT the port index.
        /// </summary>
        private void RestoreLinksToGates(Dictionary<DiagramNode, int> gatesAnchors, CPSLSymbol input, bool useDestinationInputPort)
        {
            if (gatesAnchors.Count > 0)
            {
                PSLDocument pslDoc = mDiag.Tag as PSLDocument;
                pslDoc.mIgnoreLinkEvents = true;
                pslDoc.mIgnoreNodeEvents = true;

                mDiag.SuspendLinkRouter();

                foreach (KeyValuePair<DiagramNode, int> gateAnchor in gatesAnchors)
                {
                    // Gates already linked to the surviving input are skipped so a second parallel
                    // link is not created.
                    if (!input.IsLinkedTo(gateAnchor.Key as CPSLSymbolComponent))
                    {
                        CPSLLinkComponent link = new CPSLLinkComponent(mDiag);
                        link.Origin = gateAnchor.Key;
                        link.Destination = input;
                        link.OriginAnchor = gateAnchor.Value;
                        // The anchor on the input matches the port chosen by
                        // ShouldUseDestinationInputPort, so restored links end on the same port as
                        // the merge link.
                        link.DestinationAnchor = useDestinationInputPort ? input.GetInputPortIdx() : input.GetOutputPortIdx();
                        mDiag.Links.Add(link);
                    }
                }

                pslDoc.mIgnoreLinkEvents = false;
                pslDoc.mIgnoreNodeEvents = false;

                mDiag.ResumeLinkRouter(false);
            }
        }

        private bool ShouldUseDestinationInputPort(CPSLComposite destComposite, CPSLSymbol originInput, CPSLSymbol destInput)
        {
            bool isUseSigAssignementAsLastInpuPort = false;
            CPSLComposite originComposite = originInput.FindConnectedComposite();
            CPSLComposite_1N isDestSigAssComp = destComposite as CPSLComposite_1N;

            if (isDestSigAssComp != null)
            {
                CPSLComposite_1N isOrigSigAssComp = originComposite as CPSLComposite_1N;
                // Between two signal assignments the input port is used only when both share the
                // same swap state; otherwise the output port is used.
                isUseSigAssignementAsLastInpuPort = isOrigSigAssComp != null && isOrigSigAssComp.IsSwapped == isDestSigAssComp.IsSwapped;
            }
            else
            {
                // For other composites the input port is used unless the surviving symbol is
                // itself a signal-assignment input.
                isUseSigAssignementAsLastInpuPort = !destInput.IsSignalAssignmentInput;
            }

            return isUseSigAssignementAsLastInpuPort;
        }

        /// <summary>
        /// This function removes all flip flop links (Both FlipFlopInput and normal inputs that connected to the CPSLComposite_FlipFlop).
        /// And after that it deletes the flipflop symbols itself.
        /// </summary>
        /// <param name="flipflop">The flip flop to remove</param>
        public void RemoveFlipFlop(CPSLFlipFlop flipflop)
        {
            IEC103PSLDocument pslDoc = mDiag.Tag as IEC103PSLDocument;

            if (flipflop != null)
            {
                List<CPSLSymbolComponent> allFlipFlopsComponents = flipflop.GetFlipFlopsComponents();

                bool moreThenOneLink = false;
                // Every flip-flop component is checked, and one with more than one link is enough
                // to keep the whole flip-flop.
                foreach (CPSLSymbolComponent flipflopComp in allFlipFlopsComponents)
                {
                    int numberOfLinks = flipflopComp.GetAllLinks().Count();
                    moreThenOneLink |= (numberOfLinks > 1);
                }

                // flipflops that are used more than once are not removed
                if (moreThenOneLink)
                    return;

                // The flip-flop itself is added last so it is removed together with its components
                // in one muted pass.
                allFlipFlopsComponents.Add(flipflop);

                pslDoc.mIgnoreLinkEvents = true;
                pslDoc.mIgnoreNodeEvents = true;
                foreach (CPSLSymbolComponent flipflopComp in allFlipFlopsComponents)
                {
                    mDiag.Nodes.Remove(flipflopComp);
                }

                pslDoc.mIgnoreLinkEvents = false;
                pslDoc.mIgnoreNodeEvents = false;

                // Links are rerouted once after all removals instead of after each node.
                mDiag.RouteAllLinks();
            }
        }
        #endregion

        public virtual void UpdateComplexLogic(SettingsDocumentItem settingItem)
        {
        }

        #region Serialization

        protected override void SaveTo(System.IO.BinaryWriter writer, PersistContext context)
        {
            base.SaveTo(writer, context);
        }

        protected override void LoadFrom(System.IO.BinaryReader reader, PersistContext context)
        {
            base.LoadFrom(reader, context);
        }

        #endregion
    }
}
