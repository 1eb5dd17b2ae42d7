/*
 * Builds and rebuilds composite symbols on a diagram. CreateNewComposite picks the composite class
 * from the symbol type, places it, adds it while link routing is suspended, lets it create its
 * related components, sets its status flags and adds it to the caller's component set.
 * OnIndexModified reacts to an index change. A 1:N composite is fixed in place by removing or
 * refreshing its input symbol. Any other type is removed along with its unshared dependents and
 * recreated through CreateNewComposite, then CheckInsertBounds shifts the new set if it lies at
 * negative coordinates. The diagram's Tag is cast to the owning PSLDocument.
 */
namespace PSLLib.Symbols {
    using IEC103DotNetDriver.File.Iec103;
    using MindFusion.Diagramming;
    using Studio.View.Module.Document;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;

    public class CPSLModel {
        /// <summary>
        /// Diagram that every method reads and changes; OnIndexModified expects its Tag to hold a
        /// PSLDocument.
        /// </summary>
        private Diagram mDiag;

        public CPSLModel(Diagram diag) {
            this.mDiag = diag;
        }

        /// <summary>
        /// Returns null without touching the diagram when type is not 1N, MN or LOGIK. pExtSet is
        /// passed on to CreateRelatedComponents, and the composite itself is added to it last.
        /// </summary>
        public CPSLComposite CreateNewComposite(IOSYMBOL type, SettingsDocumentItem setting, int index, string address, ref CODComponentSet pExtSet, PointF location, bool editMode = true) {
            CPSLComposite composite;
            if (type == IOSYMBOL.IOSYMBOLID_1N) {
                composite = new CPSLComposite_1N(this.mDiag);
            }
            else if (type == IOSYMBOL.IOSYMBOLID_MN) {
                composite = new CPSLComposite_MN(this.mDiag);
            }
            else {
                if (type != IOSYMBOL.IOSYMBOLID_LOGIK)
                    return null;
                composite = new CPSLComposite_Logic(this.mDiag);
            }
            composite.Create(1);
            composite.SetAddress(address);
            composite.SetIndex(index);
            composite.Move((double)location.X, (double)location.Y);
            // Routing stays suspended while the node is added, its related components are created
            // and its status is set; ResumeLinkRouter(false) ends the suspension before the
            // completeness check.
            this.mDiag.SuspendLinkRouter();
            this.mDiag.Nodes.Add(composite);
            composite.CreateRelatedComponents(setting, ref pExtSet, editMode);
            // Every new composite starts as defined, in cluster and active; read-only is added
            // only when the setting is not editable.
            SYMSTATUS symstatus = SYMSTATUS.SYMSTATUS_DEFINED | SYMSTATUS.SYMSTATUS_INCLUSTER | SYMSTATUS.SYMSTATUS_ACTIVE;
            if (!setting.IsEditable)
                symstatus |= SYMSTATUS.SYMSTATUS_READONLY;
            composite.SetStatus(symstatus, true);
            this.mDiag.ResumeLinkRouter(false);
            composite.CheckCompleteComposite();
            pExtSet.Add(composite);
            return composite;
        }

        /// <summary>
        /// Shrinks the content bounds by the adjustment handle size on every side and clamps a
        /// negative X to 0; Y is not clamped. Example: bounds (-3,5,100,50) with handle size 2
        /// become (-1,7,96,46), then X is set to 0, giving (0,7,96,46).
        /// </summary>
        public RectangleF GetContentBounds() {
            RectangleF boundsExceptExtendedNodes = this.mDiag.GetContentBounds(false, false);
            boundsExceptExtendedNodes.Inflate((float)-this.mDiag.AdjustmentHandlesSize, (float)-this.mDiag.AdjustmentHandlesSize);
            if ((double)boundsExceptExtendedNodes.X < 0.0)
                boundsExceptExtendedNodes.X = 0.0f;
            return boundsExceptExtendedNodes;
        }

        /// <summary>
        /// Unions the bounds of all components; when both left and top are non-negative nothing
        /// moves. Otherwise every component is shifted by location minus the union's top-left, on
        /// both axes. Example: union corner (-10,5) and location (20,30) give offset (30,25), so a
        /// component at (-10,5) moves to (20,30).
        /// </summary>
        public void CheckInsertBounds(CODComponentSet cSet, PointF location) {
            if (cSet.Count == 0)
                return;
            RectangleF rectangleF = cSet[0].Bounds;
            for (int index = 1; index < cSet.Count; ++index)
                rectangleF = RectangleF.Union(rectangleF, cSet[index].Bounds);
            if ((double)rectangleF.Left >= 0.0 && (double)rectangleF.Top >= 0.0)
                return;
            PointF pointF1 = new PointF((float)((double)location.X - (double)rectangleF.Left), (float)((double)location.Y - (double)rectangleF.Top));
            for (int index = 0; index < cSet.Count; ++index) {
                PointF pointF2 = pointF1;
                // Each component keeps its position relative to the others because its own current
                // left and top are offset.
                cSet[index].Move((double)cSet[index].GetBounds().Left + (double)pointF2.X, (double)cSet[index].GetBounds().Top + (double)pointF2.Y);
            }
        }

        /// <summary>
        /// Returns pComp unchanged when it is null, inactive or has a negative index. A 1:N
        /// composite is returned as is after repair. Any other type returns the rebuilt composite,
        /// or null when the parent item lookup fails or nothing is recreated.
        /// </summary>
        public CPSLComposite OnIndexModified(CPSLComposite pComp) {
            if (pComp == null || !pComp.GetStatus(SYMSTATUS.SYMSTATUS_ACTIVE) || pComp.GetIndex() < 0)
                return pComp;
            PSLDocument pslDocument = (PSLDocument)this.mDiag.Tag;
            CPSLComposite_1N cpslComposite1N = pComp as CPSLComposite_1N;
            if (cpslComposite1N != null) {
                SettingsDocumentItem item;
                // The settings item is found by the composite's column and row; if it is missing,
                // nothing changes.
                if (!pslDocument.GetItem(pComp.Column, pComp.Row, out item))
                    return pComp;
                AIec103Setting tag = item.Tag as AIec103Setting;
                // With no indexed values the composite is removed. Its first input goes too unless
                // it is a flip-flop symbol, and its output symbol goes only when it carries the
                // same address.
                if (tag.ValueByIndex.Count<int>() == 0) {
                    CPSLSymbolComponent inputComponent = cpslComposite1N.GetInputComponent(0);
                    CPSLSymbolComponent outputSymbol = cpslComposite1N.GetOutputSymbol();
                    this.mDiag.Nodes.Remove(pComp);
                    if (inputComponent != null) {
                        CPSLSymbol cpslSymbol = inputComponent as CPSLSymbol;
                        if (cpslSymbol == null || !cpslSymbol.IsFlipFlopSymbol)
                            this.mDiag.Nodes.Remove(inputComponent);
                    }
                    if (outputSymbol != null && outputSymbol.GetAddress() == pComp.GetAddress())
                        this.mDiag.Nodes.Remove(outputSymbol);
                }
                else {
                    CPSLSymbol cpslSymbol;
                    // An existing first input is reused; otherwise a new input is created in the
                    // swapped orientation and all dependents are rearranged with routing
                    // suspended.
                    if (cpslComposite1N.GetInputComponent(0) != null) {
                        cpslSymbol = cpslComposite1N.GetInputComponent(0) as CPSLSymbol;
                    }
                    else {
                        this.mDiag.SuspendLinkRouter();
                        cpslSymbol = cpslComposite1N.CreateNewInput(cpslComposite1N.IsSwapped);
                        CODComponentSet cSet = new CODComponentSet();
                        cpslComposite1N.GetAllDependents(cSet);
                        cpslComposite1N.ArrangeDependentComponents(cSet, true, cpslComposite1N.IsSwapped);
                        this.mDiag.ResumeLinkRouter(false);
                    }
                    if (tag.ValueByIndex.Count > 0) {
                        cpslSymbol.UpdateSymbol(tag.ValueByIndex[0], item);
                    }
                    else {
                        this.mDiag.Nodes.Remove(cpslSymbol);
                    }
                }
                // Runs in both branches, including after the composite has been removed from the
                // diagram.
                cpslComposite1N.CheckCompleteComposite();
            }
            else {
                // Address, index, type, bounding rectangle and position are captured first,
                // because pComp is removed and cleared before recreation.
                CODComponentSet setToRemove = new CODComponentSet();
                string address = pComp.GetAddress();
                int index = pComp.GetIndex();
                IOSYMBOL type = pComp.Type();
                RectangleF boundingRectOfComposite = pComp.GetBoundingRectOfComposite();
                PointF location = new PointF(pComp.GetBounds().X, pComp.GetBounds().Y);
                pComp.GetAllDependents(setToRemove);
                List<DiagramNode> nodesToRemove = new List<DiagramNode>();
                List<CPSLComposite> otherRowComposites = new List<CPSLComposite>();
                // nodesToRemove gathers dependents that must survive: other composites, input
                // symbols with more than one incoming link, components whose connected composite
                // is not pComp, and flip-flops. Other composites are also remembered for
                // refreshing later.
                foreach (CPSLSymbolComponent component in setToRemove) {
                    CPSLComposite item = component as CPSLComposite;
                    if (item != null && component != pComp)
                        otherRowComposites.Add(item);

                    CPSLSymbol cpslSymbol = component as CPSLSymbol;
                    if (cpslSymbol != null)
                    {
                        // If this is an input symbol and the composite of this symbol
                        // contain another items from other rows is shared, don't break 
                        // those connections.
                        if (cpslSymbol.IsInputSymbol() &&
                            cpslSymbol.IncomingLinks.Count > 1)							
							nodesToRemove.Add(component);
					} 

                    // avoid shared items being wrongly removed eg multi-input diodes, multi-output signals etc
                    CPSLComposite currentComp = component as CPSLComposite;
                    if ((currentComp != null && currentComp != pComp) || component.FindConnectedComposite() != pComp)
                        nodesToRemove.Add(component);
					
                    if (component is CPSLFlipFlop || (component is CPSLSymbol && (component as CPSLSymbol).IsFlipFlopSymbol))
                        nodesToRemove.Add(component);
				}
                // Drops every kept node from the removal set.
                setToRemove.RemoveAll(delegate(DiagramNode x) {
                    return nodesToRemove.Contains(x);
                });

                SettingsDocumentItem sItem = null;
                // The composite's Tag may hold a parent composite whose column and row select the
                // settings item; a failed lookup returns null before anything is removed.
                CPSLComposite parentComposite = pComp.Tag as CPSLComposite;
                if (parentComposite != null) {
                    if (!pslDocument.GetItem(parentComposite.Column, parentComposite.Row, out sItem))
                        return null;
                    if (sItem == null)
                        return null;
                }
                // Document node and link events are ignored while nodes are removed and turned
                // back on right after.
                pslDocument.mIgnoreLinkEvents = true;
                pslDocument.mIgnoreNodeEvents = true;
                for (int i = 0; i < setToRemove.Count; ++i)
                    mDiag.Nodes.Remove(setToRemove[i]);
                pslDocument.mIgnoreNodeEvents = false;
                pslDocument.mIgnoreLinkEvents = false;

                pComp.SetIndex(-1);
                pComp = null;

                // Recreation happens only when the item has at least one value presentation;
                // otherwise the method returns null.
                if (sItem.FullValuePresentation.Count() > 0)
                {
                    setToRemove.Clear();
                    pComp = this.CreateNewComposite(type, sItem, index, address, ref setToRemove, location);
                    // The new set is moved to the old composite's bounding corner only if it lies
                    // at negative coordinates.
                    this.CheckInsertBounds(setToRemove, boundingRectOfComposite.Location);
                    // Composites that shared dependents are refreshed: 1:N ones redo their layout,
                    // logic ones refresh inputs, and other types are left alone.
                    if (otherRowComposites.Count > 0) {
                        foreach (CPSLComposite item in otherRowComposites) {
                            if (item is CPSLComposite_1N) {
                                item.UpdateLayout();
                            }
                            else {
                                CPSLComposite_Logic logic = item as CPSLComposite_Logic;
                                if (logic != null)
                                    logic.RefreshInputs();
                            }
                        }
                    }
                    pComp.RefreshLinks();
                }
            }
            return pComp;
        }
    }
}
