/*
 * Handles editing actions on a logic diagram: opening the property dialog for the active node,
 * intercepting node deletion, creating symbols of a requested kind at a drop point, removing the
 * selection while keeping read-only blocks, and turning a plain gate into a composite block. The
 * diagram's Tag is expected to hold the document, which supplies logic items, settings cells and
 * selection dialogs. Composite creation resolves a logic item, refuses a second block for the same
 * cell address, then builds the block through a CPSLModel and checks insertion bounds. Node
 * deletion raised by the diagram is cancelled and then redone by this controller.
 */
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using IEC103DotNetDriver.File.Iec103;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Studio.View.Module.Document;
using static Studio.Data.Driver.ISetting;
using Melrovex.Globalization;
using Studio.View.Module.IEC103.Documents.Dialogs;
using Studio.View.Module.IEC103;
using Studio.View.Module.IEC103.Documents;


namespace PSLLib {
    using PSLLib.Symbols;

    /// <summary>
    /// Holds the view and its diagram; every node lookup, insertion and removal below goes through
    /// the cached diagram.
    /// </summary>
    public class CPSLController {

        private Diagram diagram;

        private DiagramView diagramView;

        // Constructor

        public CPSLController(DiagramView view) {
            diagramView = view;
            // The diagram is captured once, so later calls keep using this instance.
            diagram = view.Diagram;
        }

        // Properties
        public void OnProperties(object sender, MindFusion.Diagramming.NodeEventArgs e) {
            // The explicit cast requires the sender to be a Diagram; the document is taken from
            // this sender's Tag rather than from the cached field.
            MindFusion.Diagramming.Diagram diagram = (MindFusion.Diagramming.Diagram)sender;
            if (diagram == null) return;
            
            PSLDocument doc = (PSLDocument)diagram.Tag;

            // The type tests run in order and stop at the first match, so a node that is a
            // CPSLComposite always gets the composite dialog even if it would also match a later
            // type.
            PSLLib.Symbols.CPSLComposite gate = diagram.ActiveItem as PSLLib.Symbols.CPSLComposite;
            if (gate != null) {
                gate.ShowProperties();
                return; 
            } 

            PSLLib.Symbols.CPSLSymbol symbol = diagram.ActiveItem as PSLLib.Symbols.CPSLSymbol;
            if (symbol != null) {
                // A read-only symbol opens no dialog, but the method still returns here, so no
                // later type is tried.
                if (!symbol.ReadOnly) symbol.ShowProperties(doc, PSLEquationType.None);

                return;
            } 

            PSLLib.Symbols.CPSLTextComponent text = diagram.ActiveItem as PSLLib.Symbols.CPSLTextComponent;
            if (text != null) {
                text.ShowProperties(); 
                return;
            } 

            PSLLib.Symbols.CPSLTimer timer = diagram.ActiveItem as PSLLib.Symbols.CPSLTimer;
            if (timer != null) {
                timer.ShowProperties(); 
                return;
            } 

            PSLLib.Symbols.CPSLFlipFlop flipNFlop = diagram.ActiveItem as PSLLib.Symbols.CPSLFlipFlop;
            if (flipNFlop != null) {
                flipNFlop.ShowProperties(); 
                return;
            }
        }

        public void OnNodeDeleting(object sender, MindFusion.Diagramming.NodeValidationEventArgs e) 
        {
            // Cancelling first means the diagram never removes the node itself; any removal
            // happens only through OnEditClear further down.
            e.Cancel = true;

            IEC103PSLDocument document = diagram.Tag as IEC103PSLDocument;
            // While the document ignores node events, the deletion stays cancelled and nothing
            // else happens.
            if (document.mIgnoreNodeEvents)
                return;


            PSLLib.Symbols.CPSLTimer timer = null;
            // updateLogic stays true for a standalone timer, so the logic block that uses it is
            // refreshed afterwards; when the deleted node is a logic block owning a timer, that
            // block is the owner and no search is needed.
            bool updateLogic = true;
            PSLLib.Symbols.CPSLTimer symboltimer = e.Node as PSLLib.Symbols.CPSLTimer;
            if (symboltimer != null)
            {
                timer = symboltimer;
            }
            else
            {
                PSLLib.Symbols.CPSLComposite_Logic logic = e.Node as PSLLib.Symbols.CPSLComposite_Logic;
                if (logic != null && logic.Timer != null)
                {
                    timer = logic.Timer;
                    updateLogic = false;
                }
            }

            // On the timer path the node itself is not removed: only its settings cell is reset to
            // 0. The method returns even when the address cannot be parsed or the cell is not
            // found.
            if (timer != null)
            {
                string strTimerAddress = timer.GetAddress();
                int col, row;
                SettingsDocumentItem item;
                if (Common.GetColumnAndRowFromAddress(strTimerAddress, out col, out row) && document.GetItem(col, row, out item))
                {
                    document.SetValueByIndex(col, row, 0);

                    if (updateLogic)
                    {
                        // Only the first logic block whose symbols include the timer address is
                        // updated; any other block using the same address is left as is.
                        CPSLComposite_Logic update = diagram.Nodes.Where(x => { CPSLComposite_Logic logic = x as CPSLComposite_Logic; return (logic != null && logic.SymbolIncluded(strTimerAddress)); }).Cast<CPSLComposite_Logic>().FirstOrDefault();
                        if (update != null)
                            update.Update(strTimerAddress);
                    }
                }

                return;
            }

            // Any non-timer deletion clears the whole current selection, filtered by
            // GetSelectionForRemove, not only e.Node.
            OnEditClear();
        }


        /// <summary>
        /// Returns null for the group and unknown kinds, and also when a composite or flip-flop
        /// creator declines, so callers must check the result.
        /// </summary>
        public DiagramNode CreateComponent(IOSYMBOL symbolType, System.Drawing.Point location){
            DiagramNode component = null;
            switch (symbolType) {
                case IOSYMBOL.IOSYMBOLID_TEXTBOX:
                    component = CreateTextComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_GATTER_AND:
                    component = CreateANDGateComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_GATTER_OR:
                    component = CreateORGateComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_INPUT:
                    component = CreateInputComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_OUTPUT:
                    component = CreateOutputComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_LED:
                    component = CreateLEDComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_1N:
                    component = CreateComposite1N(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_MN:
                    component = CreateCompositeMN(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_LOGIK:
                    component = CreateCompositeLogic(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_FLIP_FLOP:
                    component = CreateFlipFlopComponent(location);
                    break;
                case IOSYMBOL.IOSYMBOLID_GROUP:
                    break;
                default:	// Unknown
                    break;
            }

            return component;
        }

        private PSLLib.Symbols.CPSLTextComponent CreateTextComponent(System.Drawing.Point location)
        {
            PSLLib.Symbols.CPSLTextComponent component = new PSLLib.Symbols.CPSLTextComponent(diagram);
            component.Create();
            component.SetText("Text");
            component.Move(location.X, location.Y);

            return component;
        }

        private PSLLib.Symbols.CPSLGatter_AND CreateANDGateComponent(System.Drawing.Point location)
        {
            PSLLib.Symbols.CPSLGatter_AND gate = new PSLLib.Symbols.CPSLGatter_AND(diagram);
            gate.Create(1);
            gate.SetText("&");
            gate.Move(location.X, location.Y);

            return gate;
        }

        private PSLLib.Symbols.CPSLGatter_OR CreateORGateComponent(System.Drawing.Point location)
        {
            PSLLib.Symbols.CPSLGatter_OR gate = new PSLLib.Symbols.CPSLGatter_OR(diagram);
            gate.Create(1);
            gate.Move(location.X, location.Y);

            return gate;
        }

        private PSLLib.Symbols.CPSLSymbol CreateInputComponent(System.Drawing.Point location)
        {
            // The second argument is the only difference between an input (true) and an output
            // (false) symbol.
            PSLLib.Symbols.CPSLSymbol symbol = new PSLLib.Symbols.CPSLSymbol(diagram, true);
            symbol.Create();
            symbol.Move(location.X, location.Y);
            // New input and output symbols start with all status flags cleared.
            symbol.SetStatusFlags(0);

            return symbol;
        }

        private PSLLib.Symbols.CPSLSymbol CreateOutputComponent(System.Drawing.Point location)
        {
            PSLLib.Symbols.CPSLSymbol symbol = new PSLLib.Symbols.CPSLSymbol(diagram, false);
            symbol.Create();
            symbol.Move(location.X, location.Y);
            symbol.SetStatusFlags(0);

            return symbol;
        }

        private PSLLib.Symbols.CPSLSymbol_LED CreateLEDComponent(System.Drawing.Point location)
        {
            PSLLib.Symbols.CPSLSymbol_LED symbol = new PSLLib.Symbols.CPSLSymbol_LED(diagram);
            symbol.Create();
            symbol.Move(location.X, location.Y);

            return symbol;
        }

        /// <summary>
        /// Two modes: with no item, the user picks a logic item through the document and edits its
        /// cell; with an item, the block is rebuilt from that settings cell by matching its address
        /// among the possible 1-of-N items. Returns null when no item matches, the user cancels, or
        /// the cell cannot be read.
        /// </summary>
        internal PSLLib.Symbols.CPSLComposite_1N CreateComposite1N(System.Drawing.Point location, SettingsDocumentItem item = null)
        {
            PSLLib.Symbols.CPSLModel model = new PSLLib.Symbols.CPSLModel(diagram);
            PSLLib.Symbols.CPSLComposite_1N composite = null;

            IEC103PSLDocument doc = diagram.Tag as IEC103PSLDocument;
            IEC103DotNetDriver.File.Iec103.LogicItem mapping = null;
            if (item == null)
                mapping = doc.SelectLogicItem(PSLEquationType.OneOutOfN);
            else
            {
                LogicItemList list = doc.GetPossibleLogicItems(tagDataType.LogicParam_1OoN);
                mapping = list.FirstOrDefault(x => x.CellAddress == item.Address);
            }
            if (mapping == null)
                return null;


            SettingsDocumentItem newItem = null;
            if (item == null)
            { //new symbol 
                // Only one 1-of-N block may exist per cell address; if one is already on the
                // diagram, its dialog opens instead and nothing new is created.
                PSLLib.Symbols.CPSLComposite_1N usedBlock = diagram.Nodes.Where(x => { PSLLib.Symbols.CPSLComposite_1N c = x as PSLLib.Symbols.CPSLComposite_1N; return (c != null && c.GetAddress() == mapping.CellAddress); }).Cast<PSLLib.Symbols.CPSLComposite_1N>().FirstOrDefault();
                if (usedBlock != null)
                {
                    usedBlock.ShowProperties();
                    return null; // no new one
                } 
                // A false result from EditItem ends creation with null, so no block is built for
                // an edit that did not complete.
                if (doc.EditItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem, false) == false) 
                    return null;
            } 
            else
            {
                if (doc.GetItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem) == false)
                    return null;
            }

            PSLLib.Symbols.CODComponentSet pInsert = new PSLLib.Symbols.CODComponentSet();
            // Unlike the M-of-N and logic paths, this passes the edited item's own address and a
            // fixed false as the last argument.
            DiagramNode pNewSymbol = model.CreateNewComposite(IOSYMBOL.IOSYMBOLID_1N, newItem, 0, newItem.Address, ref pInsert, new System.Drawing.PointF(location.X, location.Y), false);
            if (pNewSymbol != null)
            {
                composite = pNewSymbol as PSLLib.Symbols.CPSLComposite_1N;
                // The components filled into pInsert by CreateNewComposite are checked against the
                // drop point before links are refreshed and the block checks itself for
                // completeness.
                model.CheckInsertBounds(pInsert, new System.Drawing.PointF(location.X, location.Y));
                composite.RefreshLinks();
                composite.CheckCompleteComposite();
            }

            return composite;
        }

        /// <summary>
        /// Follows the same two-mode pattern as CreateComposite1N, but with the M-of-N item type
        /// and an extra true argument when listing possible items.
        /// </summary>
        internal PSLLib.Symbols.CPSLComposite_MN CreateCompositeMN(System.Drawing.Point location, SettingsDocumentItem item = null)
        {
            PSLLib.Symbols.CPSLModel model = new PSLLib.Symbols.CPSLModel (diagram);
            PSLLib.Symbols.CPSLComposite_MN composite = null;

            IEC103DotNetDriver.File.Iec103.LogicItem mapping = null;
            IEC103PSLDocument doc = diagram.Tag as IEC103PSLDocument;
            if (item == null)
                mapping = doc.SelectLogicItem(PSLEquationType.MOutOfN);
            else
            {
                LogicItemList list = doc.GetPossibleLogicItems(tagDataType.LogicParam_MoN, true);
                mapping = list.FirstOrDefault(x => x.CellAddress == item.Address);
            }
            if (mapping == null)
                return null;

            SettingsDocumentItem newItem = null;
            if (item == null)
            { //new symbol 
                PSLLib.Symbols.CPSLComposite_MN usedBlock = diagram.Nodes.Where(x => { PSLLib.Symbols.CPSLComposite_MN c = x as PSLLib.Symbols.CPSLComposite_MN; return (c != null && c.GetAddress() == mapping.CellAddress); }).Cast<PSLLib.Symbols.CPSLComposite_MN>().FirstOrDefault();
                if (usedBlock != null)
                {
                    usedBlock.ShowProperties();
                    return null; // no new one
                }
                if (doc.EditItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem, false) == false)
                    return null;
                    
            }
            else
            {
                if (doc.GetItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem) == false)
                    return null;
            }

            PSLLib.Symbols.CODComponentSet pInsert = new PSLLib.Symbols.CODComponentSet();
            // The last argument is true only when a new block is being created, not when
            // rebuilding from an existing item.
            DiagramNode pNewSymbol = model.CreateNewComposite(IOSYMBOL.IOSYMBOLID_MN, newItem, 0, mapping.CellAddress, ref pInsert, new System.Drawing.PointF(location.X, location.Y), (item == null));
            if (pNewSymbol != null)
            {
                composite = pNewSymbol as PSLLib.Symbols.CPSLComposite_MN;
                // Unlike the 1-of-N path, this block is moved to the drop point and laid out
                // before the insertion bounds are checked.
                composite.Move(location.X, location.Y);
                composite.UpdateLayout();


                model.CheckInsertBounds(pInsert, new System.Drawing.PointF(location.X, location.Y));
                composite.RefreshLinks();
            }

            return composite;
        }

        /// <summary>
        /// Takes a PointF; CreateComponent passes a Point, which converts implicitly. Otherwise it
        /// follows the same two-mode pattern as the other composite creators.
        /// </summary>
        internal PSLLib.Symbols.CPSLComposite_Logic CreateCompositeLogic(System.Drawing.PointF location, SettingsDocumentItem item = null)
        {
            PSLLib.Symbols.CPSLModel model = new PSLLib.Symbols.CPSLModel(diagram);
            PSLLib.Symbols.CPSLComposite_Logic composite = null;

            IEC103DotNetDriver.File.Iec103.LogicItem mapping = null;
            IEC103PSLDocument doc = diagram.Tag as IEC103PSLDocument;
            if (item == null)
                mapping = doc.SelectLogicItem(PSLEquationType.Logic);
            else
            {
                LogicItemList list = doc.GetPossibleLogicItems(tagDataType.LogicParam_Logik, true);
                mapping = list.FirstOrDefault(x => x.CellAddress == item.Address);
            }
            if (mapping == null)
                return null;

            SettingsDocumentItem newItem = null;
            if (item == null)
            { //new symbol 
                PSLLib.Symbols.CPSLComposite_Logic usedBlock = diagram.Nodes.Where(x => { PSLLib.Symbols.CPSLComposite_Logic c = x as PSLLib.Symbols.CPSLComposite_Logic; return (c != null && c.GetAddress() == mapping.CellAddress); }).Cast<PSLLib.Symbols.CPSLComposite_Logic>().FirstOrDefault();
                if (usedBlock != null)
                {
                    usedBlock.ShowProperties();
                    return null; // no new one
                }
                if (doc.EditItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem, false) == false)
                    return null;
            }
            else
            {
                if (doc.GetItem(Common.GetColumn(mapping.CellAddress), Common.GetRow(mapping.CellAddress), out newItem) == false)
                    return null;
            }

            PSLLib.Symbols.CODComponentSet pInsert = new PSLLib.Symbols.CODComponentSet();
            // The last argument is always true here, whether the block is new or rebuilt.
            PSLLib.Symbols.CPSLComposite pNewSymbol = model.CreateNewComposite(IOSYMBOL.IOSYMBOLID_LOGIK, newItem, 0, mapping.CellAddress, ref pInsert, location, true);
            if (pNewSymbol != null)
            {
                composite = pNewSymbol as PSLLib.Symbols.CPSLComposite_Logic;

                model.CheckInsertBounds(pInsert, location);
                composite.RefreshLinks();
                // After links are refreshed, the block is updated with its own address.
                composite.Update(pNewSymbol.GetAddress());
            }

            return composite;
        }

        private PSLLib.Symbols.CPSLFlipFlop CreateFlipFlopComponent(System.Drawing.Point location)
        {
            IEC103PSLDocument document = diagram.Tag as IEC103PSLDocument;

            // A negative index means no flip-flop was chosen, and nothing is created.
            int flipFlopIdx = document.SelectFlipFlop();
            if (flipFlopIdx < 0)
                return null;

            // Each flip-flop index may appear only once on the diagram; a duplicate shows a
            // warning and returns null.
            PSLLib.Symbols.CPSLFlipFlop existFlipFlop = diagram.Nodes.Where(x => { PSLLib.Symbols.CPSLFlipFlop y = x as PSLLib.Symbols.CPSLFlipFlop; return (y != null && y.GetFlipFlopIdx() == flipFlopIdx); }).Cast<PSLLib.Symbols.CPSLFlipFlop>().FirstOrDefault();
            if (existFlipFlop != null)
            {
                MessageBox.Show(LanguageResources.GetString("PSL_EDITOR_ThisFlipFlopAlreadyExists"), LanguageResources.GetString("Warning"), System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                return null;
            }
            PSLLib.Symbols.CPSLFlipFlop flipflop = new PSLLib.Symbols.CPSLFlipFlop(diagram, flipFlopIdx);
            flipflop.Create();
            flipflop.Move(location.X, location.Y);

            // The flip-flop is added to the diagram before its related components are created and
            // before complex logic and bounds are updated.
            diagram.Nodes.Add(flipflop);

            PSLLib.Symbols.CODComponentSet pmWasInserted = new PSLLib.Symbols.CODComponentSet();
            flipflop.CreateRelatedComponents(flipFlopIdx, ref pmWasInserted);
            flipflop.UpdateComplexLogic();

            PSLLib.Symbols.CPSLModel model = new PSLLib.Symbols.CPSLModel(diagram);
            RectangleF cont = model.GetContentBounds();
            // Unlike the composite paths, the bounds check uses the top-left of the current
            // content bounds, not the drop point.
            model.CheckInsertBounds(pmWasInserted, cont.Location);

            flipflop.RefreshLinks();

            return flipflop;
        }


        /// <summary>
        /// Copies the selected nodes into a set that skips duplicates; returns true when at least
        /// one node is selected.
        /// </summary>
        private bool GetSelectedComponents(out PSLLib.Symbols.CODComponentSet set)
        {
            set = new PSLLib.Symbols.CODComponentSet();

            Selection selection = diagram.Selection;
            for (int i = 0; i < selection.Nodes.Count; i++)
            {
                set.Add(selection.Nodes[i]);
            }

            return (set.Count > 0);
        }

        /// <summary>
        /// Takes two identical snapshots of the selection: pDel is pruned while pUnSel is walked,
        /// so removals never disturb the loop index.
        /// </summary>
        private void GetSelectionForRemove(out PSLLib.Symbols.CODComponentSet pDel)
        {
            GetSelectedComponents(out pDel);

            PSLLib.Symbols.CODComponentSet pUnSel;
            GetSelectedComponents(out pUnSel);

            for (int i = 0; i < pUnSel.Count; i++)
            {
                // The node is reached through its Tag; CODComponent sets Tag to itself, and a node
                // with a null Tag simply stays in pDel.
                object pComponent = pUnSel[i].Tag;
                if (pComponent != null)
                {
                    PSLLib.Symbols.CPSLComposite pComposite = pComponent as PSLLib.Symbols.CPSLComposite;
                    if (pComposite != null)
                    {
                        // A read-only composite keeps every node reachable through its links. If
                        // composite C links to A, walking A's links adds C back, so a linked
                        // composite keeps itself too; an unlinked one stays in pDel.
                        if (pComposite.GetStatus(PSLLib.Symbols.SYMSTATUS.SYMSTATUS_READONLY))
                        {
                            PSLLib.Symbols.CODComponentSet pRemo = new PSLLib.Symbols.CODComponentSet();
                            pComposite.GetAllDependents(pRemo);

                            for (int j = 0; j < pRemo.Count; j++)
                            {
                                pDel.Remove(pRemo[j]);
                            }
                        }
                    }
                    else
                    {
                        PSLLib.Symbols.CPSLSymbolComponent pSymbol = pComponent as PSLLib.Symbols.CPSLSymbolComponent;
                        if (pSymbol != null)
                        {
                            // A symbol is kept when the composite it connects to is read-only, and
                            // also when the symbol itself is read-only.
                            PSLLib.Symbols.CPSLComposite pComp = pSymbol.FindConnectedComposite();
                            if (pComp != null)
                            {
                                if (pComp.GetStatus(PSLLib.Symbols.SYMSTATUS.SYMSTATUS_READONLY))
                                {
                                    pDel.Remove(pSymbol);
                                }
                            }
                            if (pSymbol.GetStatus(PSLLib.Symbols.SYMSTATUS.SYMSTATUS_READONLY))
                            {
                                pDel.Remove(pSymbol);
                            }
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Removes from the diagram whatever survives the read-only filtering of the current
        /// selection.
        /// </summary>
        public void OnEditClear()
        {
            PSLLib.Symbols.CODComponentSet pDel;
            GetSelectionForRemove(out pDel);

            for (int i = 0; i < pDel.Count; i++)
            {
                diagram.Nodes.Remove(pDel[i]);
            }
        }

        /// <summary>
        /// Returns null when the gate is already a composite, which is only rechecked, and also
        /// when the output is undefined, its settings cell is missing, or its type maps to no
        /// composite kind. Otherwise the new block replaces the gate and is linked to the output.
        /// </summary>
        public PSLLib.Symbols.CPSLComposite TransformGateIntoComposite(PSLLib.Symbols.CPSLGatter gate, PSLLib.Symbols.CPSLSymbol output)
        {
            PSLLib.Symbols.CPSLComposite composite = gate as PSLLib.Symbols.CPSLComposite;
            if (composite != null)
            {
                composite.CheckCompleteComposite();
                return null;
            }

            PSLLib.Symbols.CPSLComposite newComp = null;
            PSLLib.Symbols.CPSLModel model = new PSLLib.Symbols.CPSLModel(diagram);
            PSLDocument doc = (PSLDocument)diagram.Tag;

            bool deleteGate = true;
            if (output.GetStatus(PSLLib.Symbols.SYMSTATUS.SYMSTATUS_DEFINED))
            {
                SettingsDocumentItem item = null;
                if (doc.GetItem(output.Column, output.Row, out item) == false)
                    return null;
                IEC103DotNetDriver.File.Iec103.AIec103Setting pSet = item.Tag as IEC103DotNetDriver.File.Iec103.AIec103Setting;
                PSLLib.Symbols.IOSYMBOL symType = PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_UNKNOWN;
                // Only the three logic parameter types map to a block kind; any other type leaves
                // symType unknown, so newComp stays null and the method returns null.
                switch (pSet.Type)
                {
                    case tagDataType.LogicParam_1OoN:
                        symType = PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_1N;
                        break;
                    case tagDataType.LogicParam_Logik:
                        symType = PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_LOGIK;
                        break;
                    case tagDataType.LogicParam_MoN:
                        symType = PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_MN;
                        break;
                }

                // create new composite symbol
                if (symType == PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_1N)
                {
                    PSLLib.Symbols.CODComponentSet pInsert = new PSLLib.Symbols.CODComponentSet();
                    // The 1-of-N block is built by the model at the gate's position; deleteGate
                    // becomes false, so the manual create, add, move and address steps below are
                    // skipped for it.
                    newComp = model.CreateNewComposite(symType, null, 0, output.GetAddress(), ref pInsert, new PointF(gate.Bounds.X, gate.Bounds.Y), true);
                    deleteGate = false; //inserted from the PSL instead
                }
                else if (symType == PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_MN)
                {
                    PSLLib.Symbols.CPSLComposite_MN pc = new PSLLib.Symbols.CPSLComposite_MN(diagram);
                    newComp = pc;
                }
                else if (symType == PSLLib.Symbols.IOSYMBOL.IOSYMBOLID_LOGIK)
                {
                    PSLLib.Symbols.CPSLComposite_Logic pc = new PSLLib.Symbols.CPSLComposite_Logic(diagram);
                    // The logic block takes over the gate's type.
                    pc.GateType = gate.GateType;
                    newComp = pc;
                }

                if (newComp != null)
                {
                    // Link routing is held off for the whole swap and resumed once the new link
                    // exists.
                    diagram.SuspendLinkRouter();

                    if (deleteGate)
                    {
                        // insert new PSL composite symbol
                        newComp.Create(1);
                        diagram.Nodes.Add(newComp);
                        newComp.Move(gate.Bounds.X, gate.Bounds.Y);

                        // The manually built block takes the output's address and the gate's
                        // index.
                        newComp.SetAddress(output.GetAddress());
                        newComp.SetIndex(gate.GetIndex());
                    }

                    // The caption carries over, and the old gate is then removed in every case;
                    // deleteGate only decides whether the new block is inserted by hand.
                    newComp.SetText(gate.GetCaption());

                    // remove old gate
                    diagram.Nodes.Remove(gate);

                    // create new link
                    PSLLib.Symbols.CPSLLinkComponent link = new PSLLib.Symbols.CPSLLinkComponent(diagram);
                    // Both ends use anchor 0, linking the new block to the output symbol.
                    link.Origin = newComp;
                    link.Destination = output;
                    link.OriginAnchor = 0;
                    link.DestinationAnchor = 0;

                    diagram.Links.Add(link);

                    // check complete
                    newComp.SetStatus(PSLLib.Symbols.SYMSTATUS.SYMSTATUS_DEFINED | PSLLib.Symbols.SYMSTATUS.SYMSTATUS_INCLUSTER | PSLLib.Symbols.SYMSTATUS.SYMSTATUS_ACTIVE, true);
                    // The block is marked defined, in-cluster and active before it checks itself
                    // for completeness.
                    newComp.CheckCompleteComposite();

                    diagram.ResumeLinkRouter(false);
                }
            }

            return newComp;
        }
    
    }
}
