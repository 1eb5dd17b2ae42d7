/*
 * Hosts one editable diagram scheme: it loads and saves it as a binary file, keeps its undo
 * history, and checks what the user does with the mouse, arrow keys, drag and drop and a context
 * menu. Edits go through the scheme editor gSE for snapping, inserting and label editing, and the
 * validator gSV then recomputes zone association. Model events (pin point moved, nodes inserted or
 * removed) drive that snapping and zoning. Code that moves nodes itself unhooks those events first
 * and hooks them again afterwards, so its own moves do not start the handlers again. A placement
 * that fails validation is undone as one history step.
 */
namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
    using System;   
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    using global::MelbeZo.Globals;
    using global::MelbeZo.Main;
    using Syncfusion.Windows.Forms.Diagram;
    using Syncfusion.Windows.Forms.Diagram.Controls;
    using Syncfusion.Windows.Forms.Diagram.Scheme_Editor;
    using Syncfusion.Windows.Forms.Diagram.Scheme_Validation;

    public partial class DesignForm : Form
    {
        private string strFileName;
        /// <summary>
        /// Snapshot of the selection taken at mouse down and cleared at mouse up; meanwhile
        /// EventSink_PinPointChanged reads its count to tell a single-node move from a multi-node
        /// move.
        /// </summary>
        private List<Node> WhileClickSelectedNodes { get; set; }

        private const int FDR_GRP_X_OFFSET = 10;
        /// <summary>
        /// Grid pitch in model units, applied to both axes and used again to round paste positions
        /// down to a grid line.
        /// </summary>
        private const int GRID_SPACING = 60;
        /// <summary>
        /// Document size applied in the constructor while history is paused.
        /// </summary>
        private const int DESIGN_FORM_WIDTH = 5200;
        private const int DESIGN_FORM_HEIGHT = 2400;

        private classSchemeEditor gSE = new classSchemeEditor();
        private classSchemeValidation gSV = new classSchemeValidation();

        private bool gTextToolActivated;
        public bool TextToolActivated
        {
            get { return this.gTextToolActivated; }
            set { this.gTextToolActivated = value; }
        }

        private bool gRedoActivated;
        /// <summary>
        /// Set from outside; EventSink_NodeCollectionChanged reads it to treat an insertion during
        /// redo like a drop.
        /// </summary>
        public bool RedoToolActivated
        {
            get { return this.gRedoActivated; }
            set { this.gRedoActivated = value; }
        }

        /// <summary>
        /// Pointer position from the last mouse up; the context menu opens here.
        /// </summary>
        private System.Drawing.Point gMouseLoc;
        private bool gPasteToolActivated;
        private ToolTip ttClickToPaste = new ToolTip();

        public bool PasteToolActivated
        {
            get
            {
                return this.gPasteToolActivated;
            }
            // Turning the paste tool on shows the hint at once, and Design_MouseMove shows it
            // again as the pointer moves; turning it off removes every tip held by ttClickToPaste.
            set
            {
                this.gPasteToolActivated = value;
                if (gPasteToolActivated == true)
                {
                    ShowToolTip_ClickToPaste();
                }
                else
                {
                    this.ttClickToPaste.RemoveAll();
                }
            }
        }

        /// <summary>
        /// Places the hint 20 right and 50 below the controller's mouse location, relative to the
        /// form, and shows it for 100 ms, so it stays up only while mouse moves keep showing it.
        /// </summary>
        private void ShowToolTip_ClickToPaste()
        {
            PointF ptMou = (PointF)Scheme.Controller.MouseLocation;
            Point toolTipLoc = new Point((int)ptMou.X + 20, (int)ptMou.Y + 50);
            String str = Program.m_ResourceManager.GetString("TT_ClickToPaste");
            this.ttClickToPaste.Show(str, this, toolTipLoc, 100);
        }

        private bool gReloadSchemeReq;
        /// <summary>
        /// Passes through the validator's result and keeps no state of its own.
        /// </summary>
        public bool SchemeValidStatus
        {
            get { return gSV.IsSchemeValid; }
        }

        /// <summary>
        /// Only stored here; nothing in this class reads it.
        /// </summary>
        public bool SchemeReloadReqStatus
        {
            get { return this.gReloadSchemeReq; }
            set { this.gReloadSchemeReq = value; }
        }

        /// <summary>
        /// Returns false after reporting the error instead of throwing. On success the modified
        /// flag is cleared and history restarted last, so the opened document starts unmodified
        /// with an empty undo history.
        /// </summary>
        public bool OpenFile(string strDesignFileName)
        {
            try
            {
                this.Design.LoadBinary(strDesignFileName);
                RegisterEventHandlers();
                this.FileName = strDesignFileName;
                InitialiseGridSpacing();
                this.Refresh();
                InitialisePageSettings();
                // Cleared after the grid and page setup so those settings do not count as user
                // changes.
                this.Scheme.Model.Modified = false;
                this.RestartHistoryManager();
                return true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("Exception occurred:\n{0}", ex.ToString()));
                MsgBox.Show(string.Format("{0}: {1}", MSG.FILE_OPEN_ERROR_PREFIX, strDesignFileName),
                            MsgType.Error, MsgBoxButtons.Ok);
                return false;
            }
        }

        /// <summary>
        /// Does nothing when there is no file name, so callers must use SaveAsFile for an unnamed
        /// scheme.
        /// </summary>
        public void SaveFile()
        {
            if (HasFileName)
            {
                SaveAsFile(strFileName);
            }
        }

        /// <summary>
        /// FileName is set only after SaveBinary succeeds, because an exception skips that line.
        /// Failures are shown to the user and not rethrown.
        /// </summary>
        public void SaveAsFile(string strDesignFileName)
        {
            try
            {
                this.Design.SaveBinary(strDesignFileName);
                this.FileName = strDesignFileName;
            }
            catch
            {
                MsgBox.Show(MSG.FILE_SAVE_ERROR_PREFIX + strDesignFileName, MsgType.Error, MsgBoxButtons.Ok);
            }
        }

        public string FileName
        {
            get { return this.strFileName; }
            // The window title follows the name without folder or extension, e.g.
            // "schemes\Main.dsn" becomes "Main".
            set
            {
                this.strFileName = value;
                this.Text = System.IO.Path.GetFileNameWithoutExtension(this.strFileName);
            }
        }

        public bool HasFileName
        {
            // Both null and the empty string count as having no name.
            get { return this.strFileName != null && this.strFileName.Length > 0; }
        }

        /// <summary>
        /// Exposes the hosted Design control under the diagram base type; the rest of the class
        /// goes through this property.
        /// </summary>
        public Syncfusion.Windows.Forms.Diagram.Controls.Diagram Scheme
        {
            get { return this.Design; }
        }

        /// <summary>
        /// The form text set by the designer is replaced by the localised title, since no file name
        /// exists yet.
        /// </summary>
        public DesignForm()
        {
            InitializeComponent();
            ChangeLanguage();

            // Pause the history so the initial document size is not recorded
            this.Scheme.Model.HistoryManager.Pause();
            this.Scheme.Model.DocumentSize = new PageSize(DESIGN_FORM_WIDTH, DESIGN_FORM_HEIGHT);
            this.Scheme.Model.HistoryManager.Resume();
            InitialiseGridSpacing();
            InitialisePageSettings();
            RegisterEventHandlers();
            // Run last so the setup steps above leave no undo entries.
            this.RestartHistoryManager();
        }

        /// <summary>
        /// Simulate a new document to clear history manager and reset serialisation
        /// </summary>
        private void RestartHistoryManager()
        {
            // Stopping and starting again empties the undo and redo stacks.
            this.Scheme.Model.HistoryManager.Stop();
            this.Scheme.Model.HistoryManager.Start();
        }

        /// <summary>
        /// The title is replaced only for an unnamed scheme, so a loaded file keeps its file-name
        /// title after a language change.
        /// </summary>
        public void ChangeLanguage()
        {
            if (!HasFileName)
            {
                this.Text = Program.m_ResourceManager.GetString("DF_01_Title");
            }
            cxtItmEditProperties.Text = Program.m_ResourceManager.GetString("DF_CXT_Edit_Properties");
            cxtItmEditLabel.Text = Program.m_ResourceManager.GetString("DF_CXT_Edit_Label");
            cxtItmEditLabels.Text = Program.m_ResourceManager.GetString("DF_CXT_Edit_Labels");
            cxtItmEditText.Text = Program.m_ResourceManager.GetString("DF_CXT_Edit_Text");
            cxtItmCutSelection.Text = Program.m_ResourceManager.GetString("DF_CXT_Cut_Selection");
            cxtItmCopySelection.Text = Program.m_ResourceManager.GetString("DF_CXT_Copy_Selection");
            cxtItmPasteSelection.Text = Program.m_ResourceManager.GetString("DF_CXT_Paste_Selection");
            cxtItmMoveBBLabelToLeft.Text = Program.m_ResourceManager.GetString("DF_CXT_Move_Busbar_Label_To_Left");
            cxtItmMoveBBLabelToRight.Text = Program.m_ResourceManager.GetString("DF_CXT_Move_Busbar_Label_To_Right");
        }

        private void InitialiseGridSpacing()
        {
            // Paused so the grid change is not recorded as an undoable step.
            this.Scheme.Model.HistoryManager.Pause();
            Scheme.View.Grid.HorizontalSpacing = GRID_SPACING;
            Scheme.View.Grid.VerticalSpacing = GRID_SPACING;
            this.Scheme.Model.HistoryManager.Resume();
        }

        /// <summary>
        /// Copies into an array, so later changes to the live selection do not alter the returned
        /// list; an empty selection gives an empty list.
        /// </summary>
        private List<Node> GetSelectionListCopy()
        {
            Node[] selectedNodes = new Node[Scheme.View.SelectionList.Count];
            Scheme.View.SelectionList.CopyTo(selectedNodes, 0);
            return new List<Node>(selectedNodes);
        }
        private void InitialisePageSettings()
        {
            this.Scheme.View.PageSettings.Landscape = true;
            this.Scheme.View.PrintZoom.UsePrintingZoom = false;
            this.Scheme.View.PrintZoom.SheetsAcross = 1;
            this.Scheme.View.PrintZoom.SheetsDown = 1;
        }

        /// <summary>
        /// Must stay paired with UnRegisterEventHandlers: a delegate added twice would run twice
        /// per event.
        /// </summary>
        public void RegisterEventHandlers()
        { 
            Scheme.Model.EventSink.PinPointChanged += new PinPointChangedEventHandler(this.EventSink_PinPointChanged);
            Scheme.Model.EventSink.NodeCollectionChanged += new CollectionExEventHandler(this.EventSink_NodeCollectionChanged);
        }

        public void UnRegisterEventHandlers()
        {
            // Removing a delegate that is not attached has no effect, so calling this twice in a
            // row is harmless.
            Scheme.Model.EventSink.PinPointChanged -= new PinPointChangedEventHandler(this.EventSink_PinPointChanged);
            Scheme.Model.EventSink.NodeCollectionChanged -= new CollectionExEventHandler(this.EventSink_NodeCollectionChanged);
        }

        [EventHandlerPriority(true)] 
        private void EventSink_NodeCollectionChanged(CollectionExEventArgs evtArgs)
        {
            // Any removal recomputes zone association; failures are ignored so the collection
            // change still completes.
            if (evtArgs.ChangeType == CollectionExChangeType.Remove)
            {
                try
                {
                    gSV.PerformDynamicZoneAssociation(this.Scheme);
                }
                catch (Exception)
                {
                }
            }
            // An insert during redo with exactly one node selected gets the same handling as a
            // drop.
            if (evtArgs.ChangeType == CollectionExChangeType.Insert &&
                this.gRedoActivated == true &&
                this.Scheme.View.SelectionList.Count == 1)
            {
                gSE.HandleDragAndDropEvent(Scheme);
            }
        }

        /// <summary>
        /// Fires whenever a node's pin point moves, including moves made by the diagram itself.
        /// </summary>
        [EventHandlerPriority(true)]
        private void EventSink_PinPointChanged(PinPointChangedEventArgs evtArgs) 
        { 
            // Unregister to prevent any more events fired by the routine below
            UnRegisterEventHandlers();

            // More than one node held at mouse down means a group move, and that is passed to
            // SnapToGrid as a flag; with no snapshot the count is 0 and the move counts as single.
            int lSelectionCount = 0;
            if (WhileClickSelectedNodes != null)
            {
                lSelectionCount = WhileClickSelectedNodes.Count;
            }
            gSE.SnapToGrid( evtArgs.NodeAffected as Node, (lSelectionCount > 1));
            // Handlers are back before zoning, so only the snapping itself runs unobserved.
            RegisterEventHandlers();
            try
            {
                gSV.PerformDynamicZoneAssociation(this.Scheme);
            }
            catch (Exception)
            {
            }
        }

        private void Design_DragOver(object sender, DragEventArgs e)
        {
			// Drag coordinates arrive in screen space; after converting to client space, dividing
			// by magnification/100 gives model units, e.g. client X 300 at magnification 150 gives
			// 200.
			Point ptClient = this.Scheme.PointToClient(new System.Drawing.Point(e.X, e.Y));
			PointF gridPoint = new PointF((ptClient.X * 100f) / this.Scheme.Magnification,
											  (ptClient.Y * 100f) / this.Scheme.Magnification);

			// Check that the element is not being placed in bounds wherein the Add functionality is disabled
			if (SchemaConst.IsInMarginBounds(this.Scheme, gridPoint) == true)
			{
				e.Effect = DragDropEffects.Copy;
			}
            else
            {
                 e.Effect = DragDropEffects.None;
            }
        }

        private void Design_DragDrop(object sender, DragEventArgs e)
        {
            // Snapping a dropped busbar link runs with handlers detached and history paused, so it
            // fires no pin-point handling and records no undo step; the finally block resumes
            // history even if snapping throws.
            try
            {
                UnRegisterEventHandlers();

                this.Scheme.Model.HistoryManager.Pause();
                try
                {
                    gSE.SnapBbLinkToGrid(Scheme);
                }
                finally
                {
                    this.Scheme.Model.HistoryManager.Resume();
                }
                      
                RegisterEventHandlers();
                gSE.HandleDragAndDropEvent(Scheme);
                gSV.PerformDynamicZoneAssociation(this.Scheme);
            }
            catch (Exception)
            {
                // Unregistering and then registering leaves exactly one subscription, whether the
                // failure happened before or after RegisterEventHandlers ran.
                UnRegisterEventHandlers();
                RegisterEventHandlers();
            }
        }

        private void Design_MouseDown(object sender, MouseEventArgs e)
        {
            WhileClickSelectedNodes = GetSelectionListCopy();
        }

        /// <summary>
        /// Keeps the paste hint following the pointer while the paste tool is on.
        /// </summary>
        private void Design_MouseMove(object sender, MouseEventArgs e)
        {
            if (this.PasteToolActivated)
            {
                ShowToolTip_ClickToPaste();
            }
        }

        /// <summary>
        /// Checks the nodes held since mouse down, then chooses one action. A right click builds
        /// the menu. An armed paste tool pastes, and an armed text tool inserts text, but only when
        /// nothing is selected. Every path leaves both tools disarmed.
        /// </summary>
        private void Design_MouseUp(object sender, MouseEventArgs e)
        {
            if (WhileClickSelectedNodes != null && WhileClickSelectedNodes.Count > 0)
            {
                ValidateLastChange(WhileClickSelectedNodes);
            }
            WhileClickSelectedNodes = null;
            gMouseLoc = e.Location;
            if (MouseButtons.Right == e.Button)
            {
                BuildContextMenu();
                this.PasteToolActivated = false;
                this.gTextToolActivated = false;
            }
            else if (this.PasteToolActivated == true && this.Scheme.View.SelectionList.Count == 0)
            {
                this.PasteToolActivated = false;
                this.gTextToolActivated = false;
                PointF ptMouse = Scheme.Controller.MouseLocation;
                PasteSelectionAt(ptMouse);
            }
            else if (this.gTextToolActivated == true && this.Scheme.View.SelectionList.Count == 0)
            {
                this.gTextToolActivated = false;
                UnRegisterEventHandlers();
                // Handlers are detached so inserting the text node triggers no snapping or zoning.
                gSE.InsertCustomText(Scheme, e);
                RegisterEventHandlers();
                this.gTextToolActivated = false;
                this.PasteToolActivated = false;
            }
            else
            {
                this.gTextToolActivated = false;
                this.PasteToolActivated = false;
            }
		}

        /// <summary>
        /// Key values are the standard virtual-key codes: 37 Left, 38 Up, 39 Right, 40 Down. Any
        /// other key, or an empty selection, does nothing.
        /// </summary>
        private void Design_KeyShiftRequired(object sender, KeyEventArgs e)
        {
            List<Node> selectedNodes = GetSelectionListCopy();
            if (selectedNodes.Count == 0)
            {
                return;
            }

            switch (e.KeyValue)
            {
                case 38:
                    ShiftNodes(selectedNodes, 0, -1, "Shift Up");
                    break;
                case 40:
                    ShiftNodes(selectedNodes, 0, 1, "Shift Down");
                    break;
                case 39:
                    ShiftNodes(selectedNodes, 1, 0, "Shift Right");
                    break;
                case 37:
                    ShiftNodes(selectedNodes, -1, 0, "Shift Left");
                    break;
            }
        }

        /// <summary>
        /// Moves every node by whole grid steps, e.g. Right with spacing 60 adds 60 to each X. The
        /// moves are one atomic action, so the single Undo in ValidateLastChange reverts the whole
        /// shift.
        /// </summary>
        private void ShiftNodes(List<Node> nodesToShift, int horShift, int verShift, string actionDesc)
        {
            float lHorSpacing = Scheme.View.Grid.HorizontalSpacing * horShift;
            float lVerSpacing = Scheme.View.Grid.VerticalSpacing * verShift;
            Scheme.Model.HistoryManager.StartAtomicAction(actionDesc);
            for (int index = 0; index < nodesToShift.Count; index++)
            {
                Node eachNode = nodesToShift[index];
                eachNode.PinPoint = new PointF(eachNode.PinPoint.X + lHorSpacing,
                                               eachNode.PinPoint.Y + lVerSpacing);
            }
            Scheme.Model.HistoryManager.EndAtomicAction();
            ValidateLastChange(nodesToShift);
        }

        /// <summary>
        /// Checks nodes in order and stops at the first bad placement. One invalid node undoes the
        /// last history action, records a bring-to-front change for the first changed node, and
        /// beeps.
        /// </summary>
        private void ValidateLastChange(List<Node> changedNodes)
        {
            bool isValidPlacement = true;
            for (int index = 0; index < changedNodes.Count && isValidPlacement; index++)
            {
                isValidPlacement = gSE.HasNodeValidPlacement(Scheme, changedNodes[index]);
            }
            if (!isValidPlacement)
            {
                Scheme.Model.HistoryManager.Undo();
                Scheme.Model.HistoryManager.RecordZorderChanged(changedNodes[0], ZOrderUpdate.BringToFront);
                SOUNDS.ProduceBeepSound();
            }
        }

        /// <summary>
        /// Hands the mode and device constraints to the scheme editor; the form keeps no copy.
        /// </summary>
        public void DefineSchemeEditorConstraints(teP746Mode eP746Mode, teIED eIED)
        {
            gSE.DefineSchemeEditorConstraints(eP746Mode, eIED);
        }

        /// <summary>
        /// The three Insert methods detach handlers so the nodes they add trigger no snapping or
        /// zoning.
        /// </summary>
        public void InsertSchemeMode(teP746Mode eP746Mode)
        {
            this.UnRegisterEventHandlers();
            gSE.InsertSchemeMode(Scheme, eP746Mode);
            this.RegisterEventHandlers();
        }

		public void InsertIEDType(teIED eIED)
		{
			this.UnRegisterEventHandlers();
			gSE.InsertIEDType(Scheme, eIED);
			this.RegisterEventHandlers();
		}

        public void InsertSchemeVersion(teSchemeVersion eSchemeVersion)
        {
            this.UnRegisterEventHandlers();
            gSE.InsertSchemeVersion(Scheme, eSchemeVersion);
            this.RegisterEventHandlers();
        }

	#region Context Menu Items
	
        private void cxtItmEditText_Click(object sender, EventArgs e)
        {
            if (this.Scheme.View.SelectionList.Count == 1)
            {
                gSE.EditCustomText(Scheme.View.SelectionList.First as TextNode);
            }
        }

        /// <summary>
        /// The edit and the zone recalculation share one atomic action, so one undo reverts both.
        /// </summary>
        private void cxtItmEditProperties_Click(object sender, EventArgs e)
        {
            if (this.Scheme.View.SelectionList.Count == 1)
            {
                Scheme.Model.HistoryManager.StartAtomicAction("Edit Properties");
                gSE.EditProperties(Scheme.Model.Nodes, Scheme.View.SelectionList.First);
                gSV.PerformDynamicZoneAssociation(this.Scheme);
                Scheme.Model.HistoryManager.EndAtomicAction();
            }
        }

        /// <summary>
        /// Does the same as the Edit Labels item, with the same history entry name.
        /// </summary>
        private void cxtItmEditLabel_Click(object sender, EventArgs e)
        {
            if (this.Scheme.View.SelectionList.Count == 1)
			{
                Scheme.Model.HistoryManager.StartAtomicAction("Edit Labels");
                gSE.EditLabels(Scheme.View.SelectionList.First);
                Scheme.Model.HistoryManager.EndAtomicAction();
			}
        }

		private void cxtItmEditLabels_Click(object sender, EventArgs e)
		{
            if (this.Scheme.View.SelectionList.Count == 1)
            {
                Scheme.Model.HistoryManager.StartAtomicAction("Edit Labels");
                gSE.EditLabels(Scheme.View.SelectionList.First);
                Scheme.Model.HistoryManager.EndAtomicAction();
            }
		}

        /// <summary>
        /// Cut and Copy run only when the controller reports they are possible.
        /// </summary>
        private void cxtItmCutSelection_Click(object sender, EventArgs e)
        {
            if (this.Scheme.Controller.CanCut)
            {
                this.Scheme.Controller.Cut();
			}
        }

        private void cxtItmCopySelection_Click(object sender, EventArgs e)
        {
            if (this.Scheme.Controller.CanCopy)
            {
                this.Scheme.Controller.Copy();
            }
        }

        /// <summary>
        /// Pastes at the controller's mouse location.
        /// </summary>
        private void cxtItmPasteSelection_Click(object sender, EventArgs e)
        {
            gTextToolActivated = false;
            Point ptScreen = this.cxtEditScheme.PointToScreen(new Point());
            // Translate point from screen co-ordinates to client co-ordinates
            Point ptClient = this.PointToClient(ptScreen);
            PointF ptMouse = Scheme.Controller.MouseLocation;
            PasteSelectionAt(ptMouse);
        }

        /// <summary>
        /// Rounds the pointer to the nearest integer, then down to a grid line; e.g. (135.6, 250)
        /// becomes (136, 250), then (120, 240). C# remainder keeps the sign, so a negative
        /// coordinate rounds toward zero. The paste, the repositioning and the drop handling are
        /// one atomic action.
        /// </summary>
        private void PasteSelectionAt(PointF ptMouse)
        {
            this.PasteToolActivated = false;
            int intMou_X = Convert.ToInt32(ptMouse.X);
            int intMou_Y = Convert.ToInt32(ptMouse.Y);
            int intX = intMou_X - intMou_X % (GRID_SPACING);
            int intY = intMou_Y - intMou_Y % (GRID_SPACING);
            Scheme.Model.HistoryManager.StartAtomicAction("Pasting element");
            this.Scheme.Controller.Paste();
            // Align the top left of the selection with the grid
            Node currSelection = this.Scheme.View.SelectionList.First;
            // With a 40 by 20 node at grid point (120, 240), the pin point becomes (140, 250).
            currSelection.PinPoint = new PointF(
                currSelection.Size.Width / 2 + intX
                , currSelection.Size.Height / 2 + intY);
            gSE.HandleDragAndDropEvent(Scheme);
            Scheme.Model.HistoryManager.EndAtomicAction();
        }

        /// <summary>
        /// Opens the menu only for exactly one selected node, or for an empty selection when the
        /// clipboard can be pasted; with several nodes selected nothing is shown.
        /// </summary>
        private void BuildContextMenu()
        {
            if (this.Scheme.View.SelectionList.Count == 1)
            {
                cxtItmCutSelection.Visible = true;
                cxtItmCopySelection.Visible = true;
                cxtItmPasteSelection.Visible = false;
                Node senderNode = Scheme.View.SelectionList.First;
                // Edit Text is offered only for nodes whose name starts with "CustomText".
                if (senderNode.Name.StartsWith("CustomText") == true)
                {
                    cxtItmEditText.Visible = true;
                }
                else
                {
                    cxtItmEditText.Visible = false;
                }

                // This item is enabled or disabled rather than hidden, depending on the editor's
                // check.
                cxtItmEditProperties.Enabled = gSE.CanEditProperties(Scheme.Model.Nodes, senderNode);
                
                // Check Busbar labels
                Diagram_Wrapper.teNodeType teNodeType = Diagram_Wrapper.DW.GetNodeType(senderNode);
                if (Diagram_Wrapper.teNodeType.BusbarLeftNodeType == teNodeType ||
                    Diagram_Wrapper.teNodeType.BusbarRightNodeType == teNodeType)
                {
                    cxtItmEditLabel.Visible = true;
                }
                else
                {
                    cxtItmEditLabel.Visible = false;
                }

				// Feeder, Busbar Group
				if (Diagram_Wrapper.teNodeType.FdrGrpNodeType == teNodeType ||
					Diagram_Wrapper.teNodeType.BusbarGrpNodeType == teNodeType)
				{
					cxtItmEditLabels.Visible = true;
				}
				else
				{
					cxtItmEditLabels.Visible = false;
				}

                // Only the opposite move is offered: a left busbar can move its label right, and a
                // right busbar left.
                if (Diagram_Wrapper.teNodeType.BusbarLeftNodeType == teNodeType)
                {
                    cxtItmMoveBBLabelToLeft.Visible = false;
                    cxtItmMoveBBLabelToRight.Visible = true;
                }
                else if (Diagram_Wrapper.teNodeType.BusbarRightNodeType == teNodeType)
                {
                    cxtItmMoveBBLabelToLeft.Visible = true;
                    cxtItmMoveBBLabelToRight.Visible = false;
                }
                else
                {
                    cxtItmMoveBBLabelToLeft.Visible = false;
                    cxtItmMoveBBLabelToRight.Visible = false;
                }

                this.cxtEditScheme.Show(Scheme, gMouseLoc);
            }
            if (this.Scheme.View.SelectionList.Count == 0 && this.Scheme.Controller.CanPaste)
            {
                cxtItmCutSelection.Visible = false;
                cxtItmCopySelection.Visible = false;
                cxtItmEditText.Visible = false;
                cxtItmEditLabel.Visible = false;
                cxtItmMoveBBLabelToLeft.Visible = false;
                cxtItmMoveBBLabelToRight.Visible = false;
                cxtItmPasteSelection.Visible = true;
                this.cxtEditScheme.Show(Scheme, gMouseLoc);
            }
        }

        /// <summary>
        /// The selected group is renamed first, then the type lookup runs on the renamed group;
        /// when it reports a right busbar, each text child is aligned to the far side.
        /// </summary>
        private void cxtItmMoveBBLabelToRight_Click(object sender, EventArgs e)
        {
            Group currGrpSel = this.Scheme.View.SelectionList.First as Group;
            currGrpSel.Name = "Busbar Right";
            if (Diagram_Wrapper.teNodeType.BusbarRightNodeType == Diagram_Wrapper.DW.GetNodeType(currGrpSel))
            {
                for (int index = 0; index < currGrpSel.ChildCount; index++)
                {
                    Node eachNode = currGrpSel.GetChild(index);
                    if (eachNode is TextNode)
                    {
                        (eachNode as TextNode).HorizontalAlignment = StringAlignment.Far;
                    }
                }
            }
        }

        /// <summary>
        /// The mirror of the right move: the group is renamed, and on a left busbar match each text
        /// child is aligned to the near side.
        /// </summary>
        private void cxtItmMoveBBLabelToLeft_Click(object sender, EventArgs e)
        {
            Group currGrpSel = this.Scheme.View.SelectionList.First as Group;
            currGrpSel.Name = "Busbar Left";
            if (Diagram_Wrapper.teNodeType.BusbarLeftNodeType == Diagram_Wrapper.DW.GetNodeType(currGrpSel))
            {
                for (int index = 0; index < currGrpSel.ChildCount; index++)
                {
                    Node eachNode = currGrpSel.GetChild(index);
                    if (eachNode is TextNode)
                    {
                        (eachNode as TextNode).HorizontalAlignment = StringAlignment.Near;
                    }
                }
            }
        }

        #endregion

	}
}
