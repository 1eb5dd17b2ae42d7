/*
 * Runs the IEC 103 protection-logic diagram editor, keeping a MindFusion diagram of gates, symbols
 * and composite blocks in step with device settings reached through a SettingsDocumentPresenter.
 * Loading either builds nodes and links from records returned by ImportPSLWorker or, when that
 * yields no symbols, reads a stored binary block whose header is followed by the serialized
 * diagram; SavePSL writes that same layout back. After either load path, settings that are
 * modified or out of step with the diagram are pushed through UpdateItem, which creates or
 * refreshes composite blocks. Diagram link events convert, veto or tidy links and composite
 * membership while the user edits, and every setting write goes through the presenter followed by
 * a refresh.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using IEC103DotNetDriver.File.Iec103;
using MindFusion.Diagramming;
using MindFusion.Drawing;
using PSLLib;
using PSLLib.Symbols;
using Studio.Data.Driver;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Module.Document;
using Studio.View.Module.Document.PSLDocumentToolbars;
using Studio.View.Module.IEC103.Documents.Dialogs;
using Studio.View.Module.IEC103.PSL;

namespace Studio.View.Module.IEC103.Documents
{
    using Common = PSLLib.Symbols.Common;

    /// <summary>
    /// Diagram document for IEC 103 programmable logic; it delegates setting lookups and edits to
    /// the presenter and symbol creation to a CPSLController bound to the same view.
    /// </summary>
    public class IEC103PSLDocument : PSLDocument
    {
        /// <summary>
        /// Created once in the constructor from the view; it supplies node double-click and
        /// deletion handlers and builds components and composites for this document.
        /// </summary>
        private CPSLController mPSLController;
        /// <summary>
        /// Source of every setting read or written here; the document itself stores no setting
        /// values.
        /// </summary>
        private SettingsDocumentPresenter mPresenter;

        #region Declaration Section

        /// <summary>
        /// Custom diagram item classes that RegisterPSLClasses registers with the diagram, so that
        /// stored diagrams containing these node and link types can be read back by LoadFromStream.
        /// </summary>
        private static readonly List<Type> mSymbolTypes = new List<Type>
        {
            typeof (CPSLSymbol),
            typeof (CPSLComposite),
            typeof (CPSLComposite_1N),
            typeof (CPSLComposite_Logic),
            typeof (CPSLComposite_MN),
            typeof (CPSLFlipFlop),
            typeof (CPSLGatter),
            typeof (CPSLGatter_AND),
            typeof (CPSLGatter_OR),
            typeof (CPSLLinkComponent),
            typeof (CPSLSymbol_Input),
            typeof (CPSLSymbol_LED),
            typeof (CPSLSymbolComponent),
            typeof (CPSLTextComponent),
            typeof (CPSLTimer),
            typeof (CODCirclePort),
            typeof (CODComponent),
            typeof (CODConnection),
            typeof (CODSymbolComponent),
            typeof (CPSLPort)
        };

        /// <summary>
        /// The controller's handlers are kept in fields so that OnHandleDestroyed can unsubscribe
        /// the very same delegate instances it subscribed; a fresh method-group conversion there
        /// would be a different delegate.
        /// </summary>
        private EventHandler <NodeEventArgs> OnProperties;
        private EventHandler<NodeValidationEventArgs> OnNodeDeleting;
        private System.ComponentModel.IContainer mComponents;

        #endregion

        /// <summary>
        /// Wires the controller's handlers to the diagram, sets a flat look (no grid, no shadows,
        /// small handles), gives plain links the default colour and registers the custom classes
        /// before any diagram content is loaded.
        /// </summary>
        public IEC103PSLDocument(SettingsDocument viewInstance, SettingsDocumentPresenter presenter) : base(viewInstance)
        {
            mPSLController = new CPSLController(mView);

            OnProperties = mPSLController.OnProperties;
            OnNodeDeleting = mPSLController.OnNodeDeleting;

            mDiagram.NodeDoubleClicked += OnProperties;
            mDiagram.NodeDeleting += OnNodeDeleting;
            mDiagram.ShowGrid = false;
            mDiagram.ShadowsStyle = ShadowsStyle.None;
            mDiagram.AdjustmentHandlesSize = 4;

            // Registering a style for DiagramLink in the theme gives every link without its own
            // pen the default link colour; the selection handlers below rely on this by setting
            // and clearing a per-link pen.
            DiagramLinkStyle linkStyle = new DiagramLinkStyle();
            linkStyle.Stroke = new MindFusion.Drawing.SolidBrush(Common.DefaultLinkColor);
            mDiagram.Theme.RegisterStyle(typeof(DiagramLink), linkStyle);
            mDiagram.LinkSelected += Diagram_LinkSelected;
            mDiagram.LinkDeselected += Diagram_LinkDeselected;

            mPresenter = presenter;

            RegisterPSLClasses();
        }

        /// <summary>
        /// Highlights a selected link by giving it its own pen in the selected colour.
        /// </summary>
        private void Diagram_LinkSelected(object sender, LinkEventArgs e)
        {
            e.Link.Pen = new MindFusion.Drawing.Pen(PSLLib.Symbols.Common.SelectedLinkColor);
        }

        /// <summary>
        /// Clearing the pen lets the link fall back to the theme style registered in the
        /// constructor, restoring the default colour.
        /// </summary>
        private void Diagram_LinkDeselected(object sender, LinkEventArgs e)
        {
            e.Link.Pen = null;
        }

        /// <summary>
        /// Registers each type in mSymbolTypes under its own class name with class version 1; the
        /// IsClassRegistered check skips types already registered, for instance by an earlier
        /// document.
        /// </summary>
        private void RegisterPSLClasses()
        {
            foreach (var type in mSymbolTypes)
            {
                if (!Diagram.IsClassRegistered(type))
                {
                    Diagram.RegisterClass(type, type.Name, 1);
                }
            }
        }

        public CPSLController GetController()
        {
            return mPSLController;
        }

        /// <summary>
        /// Editing is fully delegated to the presenter; allowEmptyValue is passed through
        /// unchanged.
        /// </summary>
        public override bool EditItem(int column, int row, out SettingsDocumentItem settingItem, bool allowEmptyValue = true)
        {
            return mPresenter.EditSettingItem(column, row, out settingItem, allowEmptyValue);
        }

        /// <summary>
        /// Writes an index as the setting's string value, e.g. idx 3 becomes "3", then refreshes
        /// the presenter; returns false without change when no item exists at the cell.
        /// </summary>
        public override bool SetValueByIndex(int column, int row, int idx)
        {
            // GetItem goes through the presenter, so a false result here means the presenter has
            // no item at this column and row.
            if (!GetItem(column, row, out var i))
            {
                return false;
            }

            (i.Tag as AIec103Setting).Value = idx.ToString();
            mPresenter.RefreshSimple(true);
            return true;
        }

        /// <summary>
        /// Same flow as SetValueByIndex, but stores the given string verbatim.
        /// </summary>
        public override bool SetValueByString(int column, int row, string v)
        {
            if (!GetItem(column, row, out var i))
            {
                return false;
            }

            (i.Tag as AIec103Setting).Value = v;
            mPresenter.RefreshSimple(true);
            return true;
        }

        public override bool GetItem(int column, int row, out SettingsDocumentItem settingItem)
        {
            return mPresenter.GetSettingItem(column, row, out settingItem);
        }

        /// <summary>
        /// Pure pass-through to the presenter.
        /// </summary>
        public bool BelongsToLogicGroup(int column, int row)
        {
            return mPresenter.BelongsToLogicGroup(column, row);
        }

        /// <summary>
        /// Looks up the settings document that is open for the same file proxy and asks it for the
        /// group name; an empty string is returned when that open file is not an
        /// IEC103SettingsDocument.
        /// </summary>
        public string GetGroupNameInReferenceLanguage(int column, int row)
        {
            var doc = mPresenter.FilesManager.OpenFiles[mPresenter.FileProxy] as IEC103SettingsDocument;
            if (doc == null)
            {
                return string.Empty;
            }

            return doc.GetGroupNameInReferenceLanguage(column, row);
        }

        /// <summary>
        /// Same lookup as GetGroupNameInReferenceLanguage, returning the setting name instead of
        /// the group name.
        /// </summary>
        public string GetSettingNameInReferenceLanguage(int column, int row)
        {
            var doc = mPresenter.FilesManager.OpenFiles[mPresenter.FileProxy] as IEC103SettingsDocument;
            if (doc == null)
            {
                return string.Empty;
            }

            return doc.GetSettingNameInReferenceLanguage(column, row);
        }

        /// <summary>
        /// Replaces the setting's index list and refreshes; LinkDeleted calls this with an empty
        /// list to clear a signal assignment.
        /// </summary>
        [CLSCompliant(false)]
        public void SetSettingValueByIndex(AIec103Setting setting, List<int> valueByIndex)
        {
            setting.ValueByIndex = valueByIndex;
            mPresenter.RefreshSimple(true);
        }

        [CLSCompliant(false)]
        public void SetSettingValueByLogicItemList(AIec103Setting setting, LogicItemList logicItems)
        {
            setting.ValueByLogicItemList = logicItems;
            mPresenter.RefreshSimple(true);
        }

        /// <summary>
        /// Maps the toolbar action to a symbol type and lets the controller build the component at
        /// the given location. Non-composite results are added to the diagram here; composite
        /// results are not added by this method but still count as inserted. A null result from the
        /// controller yields false.
        /// </summary>
        protected override bool InsertComponent(PSLDocumentToolbar.ToolbarActions toolbarAction, Point location)
        {
            var added = false;
            var symbolType = GetSymbolTypeBasedOnToolbarAction(toolbarAction);
            var symbol = mPSLController.CreateComponent(symbolType, location);
            if (symbol != null)
            {
                if (!(symbol is CPSLComposite))
                {
                    mDiagram.Nodes.Add(symbol);
                }

                added = true;
            }

            return added;
        }

        /// <summary>
        /// Collects model settings whose Tag is an ISetting of the requested data type, optionally
        /// only editable ones, and returns the ISetting objects in model order.
        /// </summary>
        protected override List<ISetting> GetListOfPossibleSettings(ISetting.tagDataType dataType, bool onlyEditable = true)
        {
            var terminals = mPresenter.AllSettingsFromModel.Where(x => x.Tag is ISetting && (x.Tag as ISetting).Type == dataType).ToList();
            if (onlyEditable)
            {
                terminals = terminals.Where(x => x.IsEditable).ToList();
            }

            return terminals.Select(x => x.Tag as ISetting).ToList();
        }

        /// <summary>
        /// Builds the pick list for the address dialog from GetListOfPossibleSettings. Each entry's
        /// index is its position in that list and its text is
        /// "column.row&lt;TAB&gt;group&lt;TAB&gt;name" with three-digit padding, e.g. column 5 row
        /// 12 gives "005.012".
        /// </summary>
        [CLSCompliant(false)]
        public LogicItemList GetPossibleLogicItems(ISetting.tagDataType dataType, bool onlyEditable = true)
        {
            var logicItem = default(LogicItem);
            var logicItemList = new LogicItemList();
            var terminals = GetListOfPossibleSettings(dataType, onlyEditable);
            for (int i = 0; i < terminals.Count; i++)
            {
                var t = terminals[i];
                var itemString = $"{t.Column:D3}.{t.Row:D3}\t{t.Parent.Name}\t{t.Name}";
                logicItem = new LogicItem(i, itemString, t.Visible, t.Parent.Name, t.Name);
                logicItemList.Add(logicItem);
            }

            return logicItemList;
        }

        /// <summary>
        /// Returns the first of the setting's possible logic items whose CellAddress equals the
        /// address, or null when none matches.
        /// </summary>
        [CLSCompliant(false)]
        public LogicItem GetLogicItem(AIec103Setting setting, string address)
        {
            return setting.IndexStrings_AsPossibleLogicItems().Where(x => x.CellAddress == address).FirstOrDefault();
        }

        /// <summary>
        /// With PSLEquationType.None the user first chooses an equation type; if that dialog is
        /// cancelled the type stays None and null is returned. The three known types open an
        /// address dialog listing settings of the matching data type.
        /// </summary>
        [CLSCompliant(false)]
        public LogicItem SelectLogicItem(PSLEquationType equationType = PSLEquationType.None)
        {
            var result = default(LogicItem);
            if (equationType == PSLEquationType.None)
            {
                using (var dialog = new DialogSelectEquationType())
                {
                    if (dialog.ShowDialog() == DialogResult.OK)
                    {
                        equationType = dialog.EquationType;
                    }
                }
            }

            switch (equationType)
            {
                case PSLEquationType.OneOutOfN:
                    result = GetConfigTabValue(ISetting.tagDataType.typeprg_1n);
                    break;
                case PSLEquationType.MOutOfN:
                    result = GetConfigTabValue(ISetting.tagDataType.typeprg_mn);
                    break;
                case PSLEquationType.Logic:
                    result = GetConfigTabValue(ISetting.tagDataType.typeprg_logic);
                    break;
            }

            return result;
        }
        /// <summary>
        /// Offers the first two addresses of every four-entry group in Common.mFlipFlopLogicMap
        /// that resolve to a setting, and returns the start index of the group holding the chosen
        /// address. Example: a choice matching map entry 5 returns 4. Returns -1 when nothing is
        /// chosen. mDiagram.Tag must already hold this document, as LoadData and LoadPSL set it.
        /// </summary>
        public int SelectFlipFlop()
        {
            var doc = mDiagram.Tag as IEC103PSLDocument;
            var possibles = new LogicItemList();
            var index = 0;
            // Step 4 walks group starts; the inner loop reads only offsets 0 and 1 of each group.
            for (var i = 0; i < Common.mFlipFlopLogicMap.Count; i += 4)
            {
                for (var j = 0; j < 2; j++)
                {
                    var address = Common.mFlipFlopLogicMap[i + j];
                    if (doc.GetItem(Common.GetColumn(address), Common.GetRow(address), out var item))
                    {
                        if (item.Tag is ISetting setting)
                        {
                            var itemString = $"{setting.Column:D3}.{setting.Row:D3}\t{setting.Parent.Name}\t{setting.Name}";
                            // Indexes increase only for resolved addresses, so each entry's index
                            // equals its position in possibles, which the dialog's SelectedIndexes
                            // rely on.
                            var pos = new LogicItem(index++, itemString, true, item.Parent.Name, item.Name);
                            possibles.Add(pos);
                        }
                    }
                }
            }

            using (var dialog = new DialogConfigTab(Melrovex.Globalization.LanguageResources.GetString("Address"), possibles))
            {
                dialog.DisallowEmptyValue();
                // Only the first selected index is used; the chosen item is mapped back to its
                // group by comparing CellAddress against the same two entries per group.
                if (dialog.ShowDialog() == DialogResult.OK && dialog.SelectedIndexes.Count > 0)
                {
                    var result = possibles[dialog.SelectedIndexes[0]];
                    for (var i = 0; i < Common.mFlipFlopLogicMap.Count; i += 4)
                    {
                        for (var j = 0; j < 2; j++)
                        {
                            if (result.CellAddress == Common.mFlipFlopLogicMap[i + j])
                            {
                                return i;
                            }
                        }
                    }
                }
            }

            return -1;
        }

        /// <summary>
        /// Lets the user pick one of the setting's own possible logic items through the address
        /// dialog; returns null when the list is empty or nothing is chosen.
        /// </summary>
        [CLSCompliant(false)]
        public LogicItem SelectLogicItem(AIec103Setting setting)
        {
            return GetConfigTabValue(setting.IndexStrings_AsPossibleLogicItems());
        }

        /// <summary>
        /// Builds the candidate list for the data type (editable settings only) and shows the
        /// address dialog for it.
        /// </summary>
        private LogicItem GetConfigTabValue(ISetting.tagDataType dataType)
        {
            var possibleItems = GetPossibleLogicItems(dataType);
            return GetConfigTabValue(possibleItems);
        }

        /// <summary>
        /// Shows no dialog for an empty list and then returns null. Otherwise returns the item at
        /// the first selected index, or null when the dialog is cancelled or nothing is selected.
        /// </summary>
        private LogicItem GetConfigTabValue(LogicItemList possibleItems)
        {
            var result = default(LogicItem);
            if (possibleItems.Count > 0)
            {
                using (var dialog = new DialogConfigTab(Melrovex.Globalization.LanguageResources.GetString("Address"), possibleItems))
                {
                    dialog.DisallowEmptyValue(); //Disallow empty values!
                    if (dialog.ShowDialog() == DialogResult.OK && dialog.SelectedIndexes.Count > 0)
                    {
                        result = possibleItems[dialog.SelectedIndexes[0]];
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Translates a toolbar action into the symbol id the controller understands; any action
        /// not listed yields IOSYMBOLID_UNKNOWN.
        /// </summary>
        private IOSYMBOL GetSymbolTypeBasedOnToolbarAction(PSLDocumentToolbar.ToolbarActions toolbarAction)
        {
            var symbolType = IOSYMBOL.IOSYMBOLID_UNKNOWN;
            switch (toolbarAction)
            {
                case (PSLDocumentToolbar.ToolbarActions.OneOutOfNSelection):
                    symbolType = IOSYMBOL.IOSYMBOLID_1N;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.MOutOfNSelection):
                    symbolType = IOSYMBOL.IOSYMBOLID_MN;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.BooleanEquation):
                    symbolType = IOSYMBOL.IOSYMBOLID_LOGIK;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.InsertInput):
                    symbolType = IOSYMBOL.IOSYMBOLID_INPUT;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.InsertAND):
                    symbolType = IOSYMBOL.IOSYMBOLID_GATTER_AND;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.InsertFlipFlop):
                    symbolType = IOSYMBOL.IOSYMBOLID_FLIP_FLOP;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.InsertOR):
                    symbolType = IOSYMBOL.IOSYMBOLID_GATTER_OR;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.InsertOutput):
                    symbolType = IOSYMBOL.IOSYMBOLID_OUTPUT;
                    break;
                case (PSLDocumentToolbar.ToolbarActions.PasteTextField):
                    symbolType = IOSYMBOL.IOSYMBOLID_TEXTBOX;
                    break;
            }

            return symbolType;
        }

        /// <summary>
        /// Brings the diagram in line with one composite-type setting. First it updates a composite
        /// whose address equals the setting's, rebuilding its logic when the parameter tree
        /// changed, and tells the model the index changed. Next it refreshes a logic composite that
        /// contains a symbol at this address. When neither exists, a new composite is created below
        /// the current content. A 1-out-of-N result finally gets its flip-flop refreshed.
        /// </summary>
        private void UpdateCompositeItem(SettingsDocumentItem settingItem, bool parameterTreeChange = false)
        {
            var setting = settingItem.Tag as AIec103Setting;
            // A CPSLModel over the current diagram; used here for index-change notification and
            // for measuring existing content.
            var model = new CPSLModel(mDiagram);
            var composite = mDiagram.Nodes
                .Where(x => (x is CPSLComposite) && (x as CPSLComposite).GetAddress() == settingItem.Address)
                .Cast<CPSLComposite>().FirstOrDefault();

            if (composite != null)
            {
                if (parameterTreeChange)
                {
                    composite.UpdateComplexLogic(settingItem);
                }

                model.OnIndexModified(composite);
            }

            var composite_logic = mDiagram.Nodes
                .Where(x => (x is CPSLComposite_Logic) && (x as CPSLComposite_Logic).SymbolIncluded(settingItem.Address))
                .Cast<CPSLComposite_Logic>().FirstOrDefault();

            if (composite_logic != null)
            {
                composite_logic.Update(settingItem.Address);
            }

            // New composites are placed at the left margin just below existing content, e.g.
            // content ending at y 400 puts the block at 400 plus GATTER_GAP_Y, so they do not
            // overlap earlier blocks.
            if (composite == null && composite_logic == null)
            {
                var contentBounds = model.GetContentBounds();
                int x = Common.MARGIN_LEFT;
                var y = Convert.ToInt32(contentBounds.Bottom) + Common.GATTER_GAP_Y;
                var position = new Point(x, y);

                switch (setting.Type)
                {
                    // For 1-out-of-N the output symbol is refreshed only when it shares the
                    // composite's address, and the composite is then updated for that address.
                    case (ISetting.tagDataType.typeprg_1n):
                        composite = mPSLController.CreateComposite1N(position, settingItem);
                        var output = composite.GetOutputSymbol() as CPSLSymbol;
                        if (output != null && composite.GetAddress() == output.GetAddress())
                        {
                            output.UpdateSymbol(settingItem);
                        }

                        composite.Update(settingItem.Address);
                        break;

                    case (ISetting.tagDataType.typeprg_logic):
                        composite = mPSLController.CreateCompositeLogic(position, settingItem);
                        composite.Update(settingItem.Address);
                        break;

                    // M-out-of-N composites get no further update call after creation.
                    case (ISetting.tagDataType.typeprg_mn):
                        composite = mPSLController.CreateCompositeMN(position, settingItem);
                        break;
                }
            }

            // Also runs when an existing composite was found above, so any 1-out-of-N composite
            // touched here refreshes its flip-flop.
            var n = composite as CPSLComposite_1N;
            if (n != null)
            {
                n.UpdateFlipFlop();
            }
        }

        /// <summary>
        /// Entry point after a setting change. Composite-type settings update their composite
        /// directly. Then, if a logic composite includes a symbol at this address, that composite
        /// is rebuilt through its own setting, unless that composite was just handled or the
        /// changed setting is one of its signal-assignment outputs.
        /// </summary>
        public override void UpdateItem(SettingsDocumentItem settingItem, bool parameterTreeChange = false)
        {
            // The address is split into column and row to fetch the live item, whose Tag holds the
            // setting.
            Common.GetColumnAndRowFromAddress(settingItem.Address, out var column, out var row);

            if (!GetItem(column, row, out var item))
            {
                return;
            }

            var setting = item.Tag as AIec103Setting;

            //Hat sich der Parameter geändert, der Symbole enthält? Composite erzeugen, zuweisen, verbinden.
            SettingsDocumentItem item_complexLogic = null;
            if (setting.Type == ISetting.tagDataType.typeprg_1n
                || setting.Type == ISetting.tagDataType.typeprg_logic
                || setting.Type == ISetting.tagDataType.typeprg_mn)
            {
                UpdateCompositeItem(settingItem, parameterTreeChange);
                item_complexLogic = settingItem;
            }

            //Hat sich der Parameter geändert, bei dem auf das Symbol verwiesen wird? Symbol auf den neuen Parameter zeigen lassen.
            // Achtung: einen Parameter, der vom Symbol abhängt (bspw. Composite), hier nicht abarbeiten.
            var composite = mDiagram.Nodes.Where
                (x => (x is CPSLComposite_Logic) && (x as CPSLComposite_Logic).SymbolIncluded(settingItem.Address))
                .Cast<CPSLComposite_Logic>().FirstOrDefault();
            if (composite != null)
            {
                var address = composite.GetAddress();

                //Parameter Composite verursachte diese Änderung, wird oben schon verarbeitet/ausgelassen!
                if (item_complexLogic != null)
                {
                    if (address == item_complexLogic.Address)
                    {
                        return;
                    }
                }

                //is sigassign item output? then don't calculate it...
                for (var i = 0; i < Common.mSigAssignOutputMap.Count; i += 3)
                {
                    if (Common.mSigAssignOutputMap[i] == address)
                    {
                        if (Common.mSigAssignOutputMap[i + 1] == settingItem.Address || Common.mSigAssignOutputMap[i + 2] == settingItem.Address)
                        {
                            return; //we are output? then nothing to do!
                        }
                    }
                }

                //Umweg über das Composite notwendig
                bool b = Common.GetColumnAndRowFromAddress(address, out column, out row);
                if (GetItem(column, row, out var item_LogicalComposite))
                {
                    UpdateCompositeItem(item_LogicalComposite, parameterTreeChange);
                }
            }
        }

        /// <summary>
        /// Runs the import worker while pumping Windows messages, so the UI keeps repainting but
        /// the caller waits until the worker finishes. If the worker produced symbols the diagram
        /// is built from them; otherwise the stored binary diagram is loaded via LoadPSL. Both
        /// paths end with IsLoaded set.
        /// </summary>
        public override void LoadData(IFileProxy proxy)
        {
            var worker = new ImportPSLWorker(proxy);
            worker.RunWorkerAsync();
            while (worker.IsBusy)
                Application.DoEvents();

            // The diagram's Tag points back to this document; SelectFlipFlop reads the document
            // from there.
            mDiagram.Tag = this;
            var result = worker.GetSymbols();
            if (result.Item1.Count > 0)
            {
                CreateDiagram(result);
                IsLoaded = true;
                return;
            }

            LoadPSL();

            mDiagram.Tag = this;
            IsLoaded = true;
        }

        /// <summary>
        /// Rebuilds the diagram from imported records. Symbols are created by numeric type and
        /// indexed by id; connections then become links between mapped symbols; finally composites
        /// are post-processed and modified settings applied. Errors are shown in a message box, and
        /// link routing is resumed and the view reassigned afterwards either way.
        /// </summary>
        public void CreateDiagram((List<ImportPSLWorker.PSLSymbol>, List<ImportPSLWorker.PSLConnection>) result)
        {
            mView.Diagram = new Diagram();

            // Maps imported symbol ids to the created nodes so connections, which reference ids,
            // can find their ends.
            Dictionary<int, DiagramNode> symMap = new Dictionary<int, DiagramNode>();

            try
            {
                foreach (var sym in result.Item1)
                {
                    // Null records, ids below 1 and repeated ids are skipped, so the first symbol
                    // with a given id wins.
                    if (sym != null &&
                        sym.id >= 1 &&
                        !symMap.ContainsKey(sym.id))
                    {
                        switch (sym.type)
                        {
                            case 1:
                                var text = new CPSLTextComponent(mDiagram);
                                text.Create();
                                text.SetText(sym.text);
                                text.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(text);
                                symMap.Add(sym.id, text);
                                break;

                            case 2:
                            // These type codes get no node, so connections referencing them are
                            // dropped later because their ids never enter the map.
                            case 103:
                            case 105:
                            case 106:
                            case 107:
                                continue;
                            case 100:
                                var andSym = new CPSLGatter_AND(mDiagram);
                                andSym.Create(sym.inputs);
                                andSym.SetText(sym.text);
                                andSym.SetStatusFlags((SYMSTATUS)sym.status);
                                andSym.SetAddress(sym.address);
                                andSym.SetIndex(sym.index);
                                andSym.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(andSym);
                                symMap.Add(sym.id, andSym);
                                break;

                            case 101:
                                var orSym = new CPSLGatter_OR(mDiagram);
                                orSym.Create(sym.inputs);
                                orSym.SetStatusFlags((SYMSTATUS)sym.status);
                                orSym.SetAddress(sym.address);
                                orSym.SetIndex(sym.index);
                                orSym.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(orSym);
                                symMap.Add(sym.id, orSym);
                                break;

                            case 102:
                                // The constructor flag marks this as the inverted-input variant;
                                // the record's inverted value is also copied to the Inverted
                                // property.
                                var invInput = new CPSLSymbol(mDiagram, true);//input inverted
                                invInput.Create();
                                invInput.SetText(sym.text);
                                invInput.SetStatusFlags((SYMSTATUS)sym.status);
                                invInput.SetAddress(sym.address);
                                invInput.SetIndex(sym.index);
                                invInput.Inverted = sym.inverted;
                                invInput.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(invInput);
                                symMap.Add(sym.id, invInput);
                                break;

                            case 104:
                                var plainSymbol = new CPSLSymbol(mDiagram, false);
                                plainSymbol.Create();
                                plainSymbol.SetText(sym.text);
                                plainSymbol.SetStatusFlags((SYMSTATUS)sym.status);
                                plainSymbol.SetAddress(sym.address);
                                plainSymbol.SetIndex(sym.index);
                                plainSymbol.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(plainSymbol);
                                symMap.Add(sym.id, plainSymbol);
                                break;

                            case 200:
                                var logic_1N = new CPSLComposite_1N(mDiagram);
                                logic_1N.Create(sym.inputs);
                                logic_1N.SetStatusFlags((SYMSTATUS)sym.status);
                                logic_1N.SetAddress(sym.address);
                                logic_1N.SetIndex(sym.index);
                                logic_1N.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(logic_1N);
                                symMap.Add(sym.id, logic_1N);
                                break;

                            case 201:
                                var logic_mn = new CPSLComposite_MN(mDiagram);
                                logic_mn.Create(sym.inputs);
                                logic_mn.SetStatusFlags((SYMSTATUS)sym.status);
                                logic_mn.SetAddress(sym.address);
                                logic_mn.SetIndex(sym.index);
                                logic_mn.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(logic_mn);
                                symMap.Add(sym.id, logic_mn);
                                break;

                            case 202:
                                var logic_logic = new CPSLComposite_Logic(mDiagram);
                                logic_logic.Create(sym.inputs);
                                logic_logic.SetStatusFlags((SYMSTATUS)sym.status);
                                logic_logic.SetAddress(sym.address);
                                logic_logic.SetIndex(sym.index);
                                logic_logic.Move(sym.x, sym.y);
                                mDiagram.Nodes.Add(logic_logic);
                                symMap.Add(sym.id, logic_logic);
                                break;
                        }
                    }
                }

                // Routing is suspended while links are added and resumed after the try block,
                // followed by a single RouteAllLinks pass.
                mDiagram.SuspendLinkRouter();

                for (var i = 0; i < result.Item2.Count; i++)
                {
                    var srcConn = result.Item2[i];
                    // A missing id leaves the node null, which the check below treats as an
                    // unusable connection.
                    symMap.TryGetValue(srcConn.srcSymbolId, out var drawOrigin);
                    symMap.TryGetValue(srcConn.dstSymbolId, out var drawDest);

                    // Both ends need at least one anchor point, since links attach to anchors by
                    // index.
                    if (drawOrigin != null && drawDest != null &&
                        drawOrigin.AnchorPattern != null && drawOrigin.AnchorPattern.Points.Count >= 1 &&
                        drawDest.AnchorPattern != null && drawDest.AnchorPattern.Points.Count >= 1)
                    {
                        var found = false;

                        // Skips a connection that duplicates an existing link with the same nodes
                        // and anchor indices.
                        foreach (var resultLink in mDiagram.Links)
                        {
                            if (resultLink.Origin == drawOrigin &&
                                resultLink.OriginAnchor == srcConn.srcPort &&
                                resultLink.Destination == drawDest &&
                                resultLink.DestinationAnchor == srcConn.dstPort)
                            {
                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            CPSLLinkComponent dlink = new CPSLLinkComponent(mDiagram);
                            dlink.Origin = drawOrigin;
                            dlink.Destination = drawDest;
                            dlink.OriginAnchor = srcConn.srcPort;
                            dlink.DestinationAnchor = srcConn.dstPort;
                            // An anchor index of -1 means no port was given, so such a link is not
                            // added to the diagram.
                            if (dlink.OriginAnchor != -1 && dlink.DestinationAnchor != -1)
                            {
                                mDiagram.Links.Add(dlink);
                                dlink.Route();
                            }

                            // An inverted symbol feeding a logic composite marks the composite's
                            // destination port as inverted; the else branch handles the reverse
                            // direction, marking the source port.
                            if (dlink.Origin.Tag is CPSLSymbol srcSym &&
                                srcSym.Inverted)
                            {
                                if (dlink.Destination.Tag is CPSLComposite_Logic logic)
                                {
                                    logic.GetPort(srcConn.dstPort).SetPortInverted(true);
                                }
                            }
                            else
                            if (dlink.Destination.Tag is CPSLSymbol dstSym &&
                                dstSym.Inverted)
                            {
                                if (dlink.Origin.Tag is CPSLComposite_Logic logic2)
                                {
                                    logic2.GetPort(srcConn.srcPort).SetPortInverted(true);
                                }
                            }
                        }
                    }
                }

                // Only 1-out-of-N composites not yet swapped and reporting that their input and
                // output should be swapped are swapped, so a composite is never swapped back.
                var resultsLogic1N = mDiagram.Nodes
                    .Where(x => (x is CPSLComposite_1N && !(x as CPSLComposite_1N).IsSwapped && (x as CPSLComposite_1N).ShouldInputAndOutputBeSwapped()))
                    .Cast<CPSLComposite_1N>().ToList();

                for (var i = 0; i < resultsLogic1N.Count; i++)
                {
                    resultsLogic1N[i].SwapInputAndOutput();
                }

                // Logic composites are collected by Tag before notifying the model, so the
                // notifications iterate a fixed list instead of the node collection.
                var resultsLogic = new List<CPSLComposite_Logic>();
                for (var i = 0; i < mDiagram.Nodes.Count; i++)
                {
                    if (mDiagram.Nodes[i].Tag is CPSLComposite_Logic logic)
                    {
                        resultsLogic.Add(logic);
                    }
                }
                var model = new CPSLModel(mDiagram);
                for(var i = 0; i < resultsLogic.Count; i++)
                {
                    model.OnIndexModified(resultsLogic[i]);
                }

                // An empty address is passed to Update for every logic composite once the model
                // knows their indices.
                for (var i = 0; i < mDiagram.Nodes.Count; i++)
                {
                    if (mDiagram.Nodes[i].Tag is CPSLComposite_Logic logic)
                    {
                        logic.Update("");
                    }
                }

                var resultsLogic1NFlip = mDiagram.Nodes
                   .Where(x => (x is CPSLComposite_1N))
                   .Cast<CPSLComposite_1N>().ToList();

                for (var i = 0; i < resultsLogic1NFlip.Count; i++)
                {
                    resultsLogic1NFlip[i].UpdateFlipFlop();
                }

                // Each composite checks its own completeness last, after swaps, updates and
                // flip-flops are settled.
                for (var i = 0; i < mDiagram.Nodes.Count; i++)
                {
                    if (mDiagram.Nodes[i].Tag is CPSLComposite comp)
                    {
                        comp.CheckCompleteComposite();
                    }
                }

                // Applies settings that disagree with the freshly built diagram, as decided by
                // IsSettingToUpdate.
                ProcessModifiedSettings();
            }
            catch (ArgumentException ex)
            {
                StudioMessageBox.Show(
                    ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    ex.Message,
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                StudioMessageBox.Show(
                    ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    ex.Message,
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }

            mDiagram.ResumeLinkRouter(false);
            mDiagram.RouteAllLinks();
            mView.Diagram = mDiagram;
            mDiagram.Invalidate();
        }

        /// <summary>
        /// Unsubscribes the controller handlers attached in the constructor before the base class
        /// releases the handle.
        /// </summary>
        protected override void OnHandleDestroyed(EventArgs e)
        {
            mDiagram.NodeDoubleClicked -= OnProperties;
            mDiagram.NodeDeleting -= OnNodeDeleting;

            base.OnHandleDestroyed(e);
        }

        /// <summary>
        /// Recomputes whether each symbol component may start or end links, based on its current
        /// links; nodes that are not CODSymbolComponent are ignored.
        /// </summary>
        public void UpdateLinkingCapabilities(params DiagramNode[] nodes)
        {
            foreach (var node in nodes)
            {
                var comp = node as CODSymbolComponent;
                if (comp != null)
                {
                    comp.AllowOutgoingLinks = comp.CanBeLinkStartPoint();
                    comp.AllowIncomingLinks = comp.CanBeLinkEndPoint();
                }
            }
        }

        /// <summary>
        /// After the base handling, a link from or to a gate whose other end is a non-input symbol
        /// may let the controller turn the gate into a composite; the resulting composite then
        /// replaces that end for the capability update. Otherwise the created link is swapped for a
        /// CPSLLinkComponent copy.
        /// </summary>
        protected override void mDiagram_LinkCreated(object sender, LinkEventArgs e)
        {
            base.mDiagram_LinkCreated(sender, e);

            var origin = e.Link.Origin;
            var endpoint = e.Link.Destination;
            var transform = true;

            // Only one side is tested: a gate at the origin excludes the destination-gate branch,
            // and either gate rechecks its connectors afterwards.
            var originGate = e.Link.Origin as CPSLGatter;
            if (originGate != null)
            {
                var symbol = e.Link.Destination as CPSLSymbol;
                if (symbol != null && !symbol.IsInputSymbol())
                {
                    var composite3 = mPSLController.TransformGateIntoComposite(originGate, symbol);
                    if (composite3 != null)
                    {
                        origin = composite3;
                        transform = false;
                    }
                }

                originGate.CheckConnectors();
            }
            else
            {
                var destinationGate = e.Link.Destination as CPSLGatter;
                if (destinationGate != null)
                {
                    var symbol = e.Link.Origin as CPSLSymbol;
                    if (symbol != null && !symbol.IsInputSymbol())
                    {
                        var composite4 = mPSLController.TransformGateIntoComposite(destinationGate, symbol);
                        if (composite4 != null)
                        {
                            endpoint = composite4;
                            transform = false;
                        }
                    }

                    destinationGate.CheckConnectors();
                }
            }

            // The replacement only happens when no composite was created, because that path
            // already consumed the user's link.
            if (transform)
            {
                var link = new CPSLLinkComponent(e.Link);
                mDiagram.Links.Remove(e.Link);
                mDiagram.Links.Add(link);
            }

            UpdateLinkingCapabilities(origin, endpoint);
        }

        /// <summary>
        /// Vetoes deleting a link attached to a read-only composite; the origin is checked first,
        /// so with composites at both ends only the origin's flag is consulted.
        /// </summary>
        protected override void mDiagram_LinkDeleting(object sender, LinkValidationEventArgs e)
        {
            var composite = default(CPSLComposite);
            if (e.Link.Origin.Tag is CPSLComposite)
            {
                composite = e.Link.Origin.Tag as CPSLComposite;
            }
            else if (e.Link.Destination.Tag is CPSLComposite)
            {
                composite = e.Link.Destination.Tag as CPSLComposite;
            }

            if (composite != null)
            {
                if (composite.IsReadOnly())
                {
                    e.Cancel = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Double-clicking a link leaving a boolean-logic composite opens the editor for the
        /// setting in the row directly below the composite's address, then updates the composite so
        /// the edited value is shown. Nothing happens if the address cannot be parsed or has no
        /// logic output address.
        /// </summary>
        protected override void mDiagram_LinkDoubleClicked(object sender, LinkEventArgs e)
        {
            var gate = e.Link.Origin.Tag as CPSLComposite;
            if (gate != null && gate.Type() == IOSYMBOL.IOSYMBOLID_LOGIK)
            {
                var address = gate.GetAddress();
                if (Common.GetColumnAndRowFromAddress(address, out var column, out var row))
                {
                    if (Common.GetLogicOutputAddress(column, row, out int targetColumn, out int targetRow))
                    {
                        EditItem(column, row + 1, out var s); //Öffne das Bedienfenster für die Ausgangsvariable
                        gate.Update(address); //Nach dem Schließen des Dialogs sollten die neuen Daten verarbeitet bzw. aktualisiert werden
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing while mIgnoreLinkEvents is set. Otherwise it refreshes link capabilities of
        /// both ends, clears the signal assignment of a symbol-to-symbol link, recomputes the
        /// in-cluster status of the symbol end and removes that symbol from a connected composite,
        /// or collapses the composite when it has lost its output.
        /// </summary>
        protected override void mDiagram_LinkDeleted(object sender, LinkEventArgs e)
        {
            if (mIgnoreLinkEvents)
            {
                return;
            }

            UpdateLinkingCapabilities(e.Link.Origin, e.Link.Destination);

            var symbol_srcBeforeDst = e.Link.Origin as CPSLSymbol;
            if (symbol_srcBeforeDst != null)
            {
                var symbol2 = e.Link.Destination as CPSLSymbol;
                if (symbol2 != null)
                {
                    CPSLSymbol lsSymbol;
                    // Of two linked symbols the non-input one is the output whose
                    // signal-assignment address is looked up; when the origin is an input, the
                    // destination is used.
                    if (symbol_srcBeforeDst.IsInputSymbol())
                    {
                        lsSymbol = symbol2;
                    }
                    else
                    {
                        lsSymbol = symbol_srcBeforeDst;
                    }

                    if (Common.GetSigAssignAddressBasedOnOutput(lsSymbol.Column, lsSymbol.Row, out int column, out int row))
                    {
                        var list = new List<int>();
                        SettingsDocumentItem item = null;
                        if (!GetItem(column, row, out item))
                        {
                            return;
                        }

                        // An empty index list clears the signal assignment that linked the two
                        // symbols.
                        SetSettingValueByIndex(item.Tag as AIec103Setting, list);
                    }
                }
            }

            var symbol_dstBeforeSrc = default(CPSLSymbol);
            var symbolComponent = default(CPSLSymbolComponent);
            // The origin is checked by its Tag and the destination by the node itself.
            if (e.Link.Origin.Tag is CPSLSymbol)
            {
                symbol_dstBeforeSrc = e.Link.Origin as CPSLSymbol;
                symbolComponent = e.Link.Destination as CPSLSymbolComponent;
            }
            else if (e.Link.Destination is CPSLSymbol)
            {
                symbol_dstBeforeSrc = e.Link.Destination as CPSLSymbol;
                symbolComponent = e.Link.Origin as CPSLSymbolComponent;
            }

            if (symbol_dstBeforeSrc != null)
            {
                // A symbol stays marked as in a cluster only while it still has at least one link.
                var count = symbol_dstBeforeSrc.GetAllLinks().Count;
                symbol_dstBeforeSrc.SetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER, count > 0);
            }

            if (symbolComponent != null)
            {
                var compositeConnected1 = symbolComponent.FindConnectedComposite();
                if (compositeConnected1 != null)
                {
                    // With no output symbol left the composite cannot stand, so every dependent
                    // symbol leaves the cluster and, unless the detached symbol is an input,
                    // input-capable dependents are removed from the composite's value; the early
                    // return skips the single-input removal below.
                    if (compositeConnected1.GetOutputSymbol() == null)//Der gelöste Link muss zum Zusammenbruch/zur Löschung des Composites führen
                    {
                        var result = new CODComponentSet();

                        compositeConnected1.GetAllDependents(result);
                        for (var i = 0; i < result.Count; i++)//Jedes abhängige Symbol muss aus dem Composite herausgelöst werden (SYMSTATUS > In Cluster)
                        {
                            var symbol3 = result[i].Tag as CPSLSymbol;//alle gebundenen eingänge freigeben + symstatus handling
                            if (symbol3 != null)
                            {
                                symbol3.SetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER, false);
                                if (!symbol_dstBeforeSrc.IsInputSymbol())
                                {
                                    if (symbol3.IsInputSymbol() || symbol3.CanBeLogicInput)
                                    {
                                        compositeConnected1.RemoveInputFromValue(symbol3.GetAddress());
                                    }
                                }
                            }
                        }

                        return;
                    }

                    // The composite still has its output, so only the detached symbol's address is
                    // removed from its inputs.
                    compositeConnected1.RemoveInputFromValue(symbol_dstBeforeSrc.GetAddress());
                }
            }
        }

        /// <summary>
        /// Writes header plus serialized diagram through the presenter. The existing header is
        /// reused when stored data exists, otherwise a new one is made. It is serialized once to
        /// measure its length, given header and total sizes, then serialized again in front of the
        /// content. Example: 64 header bytes and 1000 content bytes store sizes 64 and 1064.
        /// </summary>
        public override void SavePSL()
        {
            var binaryData = mPresenter.LoadPSL();

            PSLHEADER headerNew;
            if (binaryData != null)
            {
                headerNew = new PSLHEADER(binaryData);
            }
            else
            {
                headerNew = new PSLHEADER();
            }

            var headerBytes = headerNew.ToArray();

            using (var ms = new MemoryStream())
            {
                mView.SaveToStream(ms, true);
                var contentBytes = ms.ToArray();
                var totalSize = headerBytes.Length + contentBytes.Length;
                headerNew.UpdateSize((uint) headerBytes.Length, (uint) totalSize);
                var fileBytes = headerNew.ToArray().Concat(contentBytes).ToArray();
                mPresenter.SavePSL(fileBytes);
            }
        }

        /// <summary>
        /// Loads the diagram from the stored binary block, then reconnects timers to the logic
        /// composites that include them and applies out-of-step settings. Without stored data it
        /// returns before any of that.
        /// </summary>
        public override void LoadPSL()
        {
            mDiagram.Tag = this;

            var binaryData = mPresenter.LoadPSL();
            if (binaryData == null)
            {
                return;
            }

            var headerOrg = new PSLHEADER(binaryData);

            var totalHeaderSize = headerOrg.GetTotalSize();
            var totalFileSize = binaryData.Length;
            // Bytes past the header's total size are cut off before parsing, e.g. 1200 stored
            // bytes with a total size of 1064 keep only the first 1064.
            var hasExtendedLogicBlock = totalFileSize - totalHeaderSize > 0;
            if (hasExtendedLogicBlock)
            {
                var justStandartBinaryData = new byte[totalHeaderSize];
                Buffer.BlockCopy(binaryData, 0, justStandartBinaryData, 0, totalHeaderSize);
                binaryData = justStandartBinaryData;
            }

            try
            {
                // Diagram content starts at the header's symbol position; everything before it is
                // skipped.
                using (var ms = new MemoryStream(binaryData.Skip(headerOrg.GetPosSymbols()).ToArray()))
                {
                    mView.LoadFromStream(ms);
                }
            }
            catch
            {
                StudioMessageBox.Show(
                    ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    "Unsupported PSL data format",
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }

            mDiagram.Tag = this;
            for (var i = 0; i < mDiagram.Nodes.Count; ++i)
            {
                var node = mDiagram.Nodes[i];
                var timer = node as CPSLTimer;
                // Each timer is refreshed, and a logic composite containing the timer's address is
                // handed the timer and updated for that address.
                if (timer != null)
                {
                    timer.Update();
                    var composite = mDiagram.Nodes
                        .Where(x => (x is CPSLComposite_Logic) && (x as CPSLComposite_Logic).SymbolIncluded(timer.GetAddress()))
                        .Cast<CPSLComposite_Logic>()
                        .FirstOrDefault();
                    if (composite != null)
                    {
                        composite.SetTimer(timer); //Virtuelle Ports wiederverwenden!
                        composite.Update(timer.GetAddress());
                    }
                }
            }

            ProcessModifiedSettings();

            mDiagram.Invalidate();
        }

        /// <summary>
        /// Calls UpdateItem with a parameter-tree change for each setting selected by
        /// GetListOfModifiedPSLSettings, in list order.
        /// </summary>
        private void ProcessModifiedSettings()
        {
            var settings = GetListOfModifiedPSLSettings();
            foreach (var setting in settings)
            {
                UpdateItem(setting, true);
            }
        }

        /// <summary>
        /// Collects 1-out-of-N settings first, regardless of editability, then editable M-out-of-N
        /// and editable logic settings; within each group only AIec103Setting tags passing
        /// IsSettingToUpdate are kept.
        /// </summary>
        private List<SettingsDocumentItem> GetListOfModifiedPSLSettings()
        {
            var logicList = mPresenter.AllSettingsFromModel.Where(x => x.Tag is ISetting && (x.Tag as ISetting).Type == ISetting.tagDataType.typeprg_1n).ToList();
            var singleLogic = mPresenter.AllSettingsFromModel.Where(x => x.Tag is ISetting && (x.Tag as ISetting).Type == ISetting.tagDataType.typeprg_mn && x.IsEditable).ToList();
            var checkboxLogic = mPresenter.AllSettingsFromModel.Where(x => x.Tag is ISetting && (x.Tag as ISetting).Type == ISetting.tagDataType.typeprg_logic && x.IsEditable).ToList();

            var settings = logicList.Where(x =>
            {
                var setting = x.Tag as AIec103Setting;
                if (setting == null)
                {
                    return false;
                }

                return IsSettingToUpdate(setting);
            }).ToList();

            settings.AddRange(singleLogic.Where(x =>
            {
                var setting = x.Tag as AIec103Setting;
                if (setting == null)
                {
                    return false;
                }

                return IsSettingToUpdate(setting);
            }).ToList());

            settings.AddRange(checkboxLogic.Where(x =>
            {
                var setting = x.Tag as AIec103Setting;
                if (setting == null)
                {
                    return false;
                }

                return IsSettingToUpdate(setting);
            }).ToList());

            return settings;
        }

        /// <summary>
        /// A modified setting always qualifies. Otherwise it qualifies when setting and diagram
        /// disagree: a symbol component exists at its column and row but its index list is empty,
        /// or no such component exists but the list has entries.
        /// </summary>
        private bool IsSettingToUpdate(AIec103Setting setting)
        {
            var updateSetting = false;
            if (setting.IsModified)
            {
                updateSetting = true;
            }
            else if (mDiagram.Nodes.Where(x =>
                    (x is CPSLSymbolComponent) &&
                    (x as CPSLSymbolComponent).Column == setting.Column &&
                    (x as CPSLSymbolComponent).Row == setting.Row).FirstOrDefault() != null)
            {
                updateSetting = setting.ValueByIndex.Count == 0;
            }
            else
            {
                updateSetting = setting.ValueByIndex.Count > 0;
            }

            return updateSetting;
        }

        //Linkable ports Gates->Composite
        protected override void mDiagram_LinkCreating(object sender, LinkValidationEventArgs e)
        {
            //bei wiederholten Linkings auf einen Punkt ist e.Node == null!
            if (e.Node == null)
            {
                return;
            }

            var symbolNode = e.Node as CPSLSymbolComponent;
            e.Node.AllowIncomingLinks = symbolNode != null && symbolNode.AcceptLink(e.Origin as CPSLSymbolComponent);
        }
        #region Component Designer generated code

        /// <summary>
        /// Disposes mComponents and then calls the base class Dispose.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // mComponents is only disposed on an explicit dispose and when it was created.
            if (disposing && (mComponents != null))
            {
                mComponents.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion
    }
}
