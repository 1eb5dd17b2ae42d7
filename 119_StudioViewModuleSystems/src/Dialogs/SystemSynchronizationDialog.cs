/*
 * Shows two systems side by side so differences can be copied from the external system into the
 * main one. The constructor opens nothing: it wraps the main path in a StorageManager and loads
 * the external path into a temporary folder with a LoadSystemWorker. The Load event then opens the
 * main connection and runs a CompareSystemsWorker, which returns three models for the left (main),
 * middle (status) and right (external) trees. Selection, expansion, collapse and vertical scroll
 * are mirrored across the trees, with handlers detached while mirroring. Copy actions run a
 * SynchronizeSystemsWorker, rebuild all three models and restore the earlier selection. Closing
 * the form closes the connection and deletes the temporary folder.
 */
using Melrovex;
using Melrovex.Globalization;
using Studio.MsgBox;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Model;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Logger;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Module.General;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Controls;
using Studio.View.Module.Systems.Managers.Compare;
using Studio.View.Module.Systems.TLV;
using Studio.View.Module.Systems.Workers;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace Studio.View.Module.Systems.Dialogs {

    /// <summary>
    /// Form for presenting two systems and their differences, used for synchronization. Form contains two trees and loads the selected systems into objects of 
    /// picked storage types and also contains a central tree view in between which shows the status of the elements if there are any differences.
    /// </summary>
    public class SystemSynchronizationDialog : Form {

        /// <summary>
        /// Key used to fetch the general view module from ViewModulesCollection, whose NodeHelpers
        /// go to CompareSystemsWorker. If the lookup yields null or another type, the cast gives
        /// null, reading NodeHelpers throws, and the catch in LoadSystems reports it.
        /// </summary>
        private const string generalViewModuleName = "Studio.View.Module.General.ViewModule";

        /// <summary>
        /// Created in InitializeSystems, connected in the Load handler, written to by
        /// SynchronizeSystemsWorker and disconnected in the FormClosing handler, so it is in use
        /// for the form's whole lifetime.
        /// </summary>
        private StorageManager                  _mainSystem;
        /// <summary>
        /// Handed only to LoadSystemWorker when the external system is read.
        /// </summary>
        private DriverCollection                _drivers;

        /// <summary>
        /// A random name under the user's temp path, computed in the constructor and handed to
        /// LoadSystemWorker. It is deleted recursively on closing, and any error from that delete
        /// is logged there.
        /// </summary>
        private string                          _tempFolderPath;

        /// <summary>
        /// Element tree of the external system as built by LoadSystemWorker; it is the second input
        /// of every comparison run by LoadSystems.
        /// </summary>
        private IElement                        _externalSystemStructure;

        /// <summary>
        /// Left-tree nodes whose entries count as different, in flat-list order. It is rebuilt
        /// after every LoadSystems and drives first/last/next/previous navigation and the toolbar
        /// enablement in UpdateButtons.
        /// </summary>
        private List<Melrovex.TLV.Tree.TreeNodeAdv> diffMainSystemNodes;

        /// <summary>
        /// Last known vertical scroll value of the right tree. The left and status trees are built
        /// with their vertical scrollbars hidden, so SelectEntries pushes this value into all three
        /// to keep rows aligned.
        /// </summary>
        private int     mainScrollPosition;
        /// <summary>
        /// True only while a user-driven selection or navigation is running. It makes SelectNodes
        /// bring the selection into view and re-read the right tree's scroll value, and each setter
        /// clears it again in a finally block.
        /// </summary>
        private bool    updateScrollPosition;

        /// <summary>
        /// Designer container owning mImagesForTree; it is released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private ImageList mImagesForTree;
        private ToolStrip mToolStrip;
        private ToolStripButton tsbCopyDifference;
        private ToolStripButton tsbCopyAllDifferences;
        private ToolStripButton tsbNextDifference;
        private ToolStripButton tsbPreviousDifference;
        private ToolStripButton tsbFirstDifference;
        private ToolStripButton tsbLastDifference;
        private ToolStripSeparator toolStripSeparator1;
        private StatusStrip mTitlePanel;
        private ToolStripStatusLabel mLabelCategory;
        private ToolStripStatusLabel mTitleIcon;
        private TableLayoutPanel tableLayoutPanel1;
        /// <summary>
        /// Main system tree: the one the other two are linked to, and the one the difference list
        /// and copy actions are based on.
        /// </summary>
        private TLVSyncControl tlvLeftSystemControl;
        private TextBox mSourcePath;
        /// <summary>
        /// External system tree. It is the only tree with a visible vertical scrollbar, so its
        /// scroll events drive the other two trees.
        /// </summary>
        private TLVSyncControl tlvRightSystemControl;
        private TextBox mExternalPath;
        /// <summary>
        /// Narrow middle column with no lines, no plus/minus and zero indent, showing per-row
        /// status text beside the two system trees.
        /// </summary>
        private TLVSyncControl tlvStatusControl;
        private FlowLayoutPanel mButtonsPanel;
        private Button mCloseButton;
        private ToolStripButton tsbCurrentDifference;

        /// <summary>
        /// Gets the TLV Model of the left system tree view.
        /// </summary>
        /// <value>The left system model.</value>
        private TLVSyncModel leftSystemModel {
            get {
                // Returns null until LoadSystems assigns a model, or if the model is not a
                // TLVSyncModel. Callers such as GetMainDiffNodes and OnNodeExpanded test for that.
                return (tlvLeftSystemControl.Model as TLVSyncModel);
            }
        }

        /// <summary>
        /// Gets the TLV Model of the status tree view.
        /// </summary>
        /// <value>The status tree model.</value>
        private TLVSyncModel statusTreeModel {
            get {
                return (tlvStatusControl.Model as TLVSyncModel);
            }
        }

        /// <summary>
        /// Gets the TLV Model of the right system tree view.
        /// </summary>
        /// <value>The right system model.</value>
        private TLVSyncModel rightSystemModel {
            get {
                return (tlvRightSystemControl.Model as TLVSyncModel);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SystemSynchronizationDialog"/> class.
        /// </summary>
        /// <param name="mainSystemPath">The main system path.</param>
        /// <param name="externalSystemPath">The external system path.</param>
        /// <param name="drivers">The drivers.</param>
        public SystemSynchronizationDialog(string mainSystemPath, string externalSystemPath, DriverCollection drivers) {
            // Stored for LoadSystemWorker, which runs at the end of this constructor.
            _drivers                = drivers;

            // Only the path is computed here; the folder name comes from GetRandomFileName, so
            // each dialog gets its own subfolder of the temp directory.
            _tempFolderPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

            // Starts empty, so Count checks in navigation and UpdateButtons see zero before any
            // comparison has run.
            diffMainSystemNodes = new List<Melrovex.TLV.Tree.TreeNodeAdv>();

            // Must run first: ChangeLanguage, the renderer and the tree setup below all touch
            // controls that InitializeComponent creates.
            InitializeComponent();
            ChangeLanguage();

            mTitlePanel.Renderer = new BlackToolStripRenderer();
            // The two system trees get an icon column and a text column; the status tree gets only
            // right-aligned text.
            InitializeTree(tlvLeftSystemControl);
            InitializeStatusTree(tlvStatusControl);
            InitializeTree(tlvRightSystemControl);

            // Linking happens before any model is assigned; the models arrive later in
            // LoadSystems.
            LinkTrees();

            // Runs the external-system load synchronously inside the constructor, with its own
            // progress dialog, before the form is shown. The main system is not yet connected at
            // this point.
            InitializeSystems(mainSystemPath, externalSystemPath);
        }

        /// <summary>
        /// Changes the language.
        /// </summary>
        private void ChangeLanguage() {
            Text                               = LanguageResources.GetString("SynchronizeSystem");
            // The title bar label shows the same resource text as the window caption.
            mLabelCategory.Text = mLabelCategory.Text = LanguageResources.GetString("SynchronizeSystem");

            mCloseButton.Text                  = LanguageResources.GetString("Close");
            tsbCopyDifference.Text             = LanguageResources.GetString("CopyDifference");
            tsbCopyAllDifferences.Text         = LanguageResources.GetString("CopyAllDifferences");
            tsbFirstDifference.Text            = LanguageResources.GetString("FirstDifference");
            tsbLastDifference.Text             = LanguageResources.GetString("LastDifference");
            tsbNextDifference.Text             = LanguageResources.GetString("NextDifference");
            tsbPreviousDifference.Text         = LanguageResources.GetString("PreviousDifference");
            tsbCurrentDifference.Text          = LanguageResources.GetString("CurrentDifference");
        }

        #region Initialization

        /// <summary>
        /// Initializes the tree.
        /// </summary>
        /// <param name="tree">The tree.</param>
        private void InitializeTree(TLVSyncControl tree) {
            // The icon control is added before the text control, so it renders to the left of the
            // text in each row.
            tree.NodeControls.Add(new General.TLV.Controls.IconTLVControl());
            // Binds the text column to the element's Text, ForeColor, NodeFont and Name properties
            // by name, with editing and double-click editing both turned off, so the trees stay
            // read-only.
            tree.NodeControls.Add(new General.TLV.Controls.TextBoxTLVControl {
                EditEnabled         = false,
                ColorProperty       = "ForeColor",
                                        FontProperty = "NodeFont",
                                        DataPropertyName    = "Text",
                                        NameProperty = "Name",
                                        LeftMargin          = 3,
                EditOnDlbClick      = false,
            });
            
            // Each system tree gets its own tooltip provider instance; the designer sets these to
            // null, so this assignment is what enables tooltips.
            tree.DefaultToolTipProvider = new TLVElementToolTipProvider();
        }

       /// <summary>
        /// Initializes the status tree.
        /// </summary>
        /// <param name="tree">The tree.</param>
        private void InitializeStatusTree(TLVSyncControl tree) {
            // Status column: text only, right-aligned with a 5-pixel margin, read from the same
            // named properties as the system trees.
            tree.NodeControls.Add(new General.TLV.Controls.TextBoxTLVControl {
                EditEnabled     = false,
                ColorProperty = "ForeColor",
                                        FontProperty = "NodeFont",
                                        DataPropertyName    = "Text",
                                        NameProperty = "Name",
                    LeftMargin      = 5,
                EditOnDlbClick  = false,
                TextAlign       = HorizontalAlignment.Right,
            });

            tree.DefaultToolTipProvider = new TLVElementToolTipProvider();
        }

        /// <summary>
        /// Links the trees.
        /// </summary>
        private void LinkTrees() {
            // Both links are registered on the left tree, making it the anchor that the status and
            // right trees are linked to.
            tlvLeftSystemControl.AddLinkedTreeView(tlvStatusControl);
            tlvLeftSystemControl.AddLinkedTreeView(tlvRightSystemControl);
        }

        #endregion Initialization

        #region Event handlers

        /// <summary>
        /// Handles the Load event of the OnSystemSynchronizationDialog control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnSystemSynchronizationDialogLoad(object sender, EventArgs e) {
            // Loading is skipped when the connection fails; in that case
            // InitializeConnectionToMainSystem has already shown the error and called Close.
            try {
                if (InitializeConnectionToMainSystem()) {
                    // Must follow a successful InitializeConnection, because CompareSystemsWorker
                    // reads from _mainSystem.
                    LoadSystems();
                    // Runs after LoadSystems has rebuilt diffMainSystemNodes, so button states
                    // reflect the fresh comparison.
                    UpdateButtons();
                }
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnTreeSelectionChanged exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Initializes the connection to main system.
        /// </summary>
        /// <returns>True if succeeded, false if failed.</returns>
        private bool InitializeConnectionToMainSystem() {
            // Returns true only when InitializeConnection does not throw. Both failure paths log,
            // show an error and close the dialog, then fall through to the final return false.
            try {
                _mainSystem.InitializeConnection();
                return true;
            } catch (DatabaseErrorException exc) {
                Trace.WriteLine(exc.ToString(), "SystemSynchronizationDialog OnSystemSynchronizationDialogLoad DatabaseErrorException");
                EventLogger.Instance.WriteException(exc);
                // Database failures report the storage path that could not be opened rather than
                // the exception text.
                string message = string.Format("{0}: {1}", LanguageResources.GetString("CouldNotOpenSystem"), _mainSystem.StoragePath);
                ShowError(message);
                Close();
            } catch (Exception exc) {
                Trace.WriteLine(exc.ToString(), "SystemSynchronizationDialog InitializeConnectionToMainSystem exception");
                Studio.Logger.EventLogger.Instance.WriteException(exc);
                // Any other failure shows a generic failure line followed by the exception message
                // on a new line.
                string message = string.Format("{0}", LanguageResources.GetString("OperationFail")) +
                                 Environment.NewLine + string.Format("{0}: {1}", LanguageResources.GetString("Message"), exc.Message);
                ShowError(message);
                Close();
            }
            return false;
        }

        /// <summary>
        /// Initializes the systems.
        /// </summary>
        private void InitializeSystems(string mainSystemPath, string externalSystemPath) {
            // The two paths are shown in disabled text boxes above their trees: the main system on
            // the left, the external one on the right.
            mSourcePath.Text = mainSystemPath;
            mExternalPath.Text = externalSystemPath;

            // Constructing the manager does not connect; the connection is opened in the Load
            // handler and closed in FormClosing.
            _mainSystem = new StorageManager(mainSystemPath);

            // The worker writes into _tempFolderPath and is disposed at the end of this using
            // block, so everything needed from it is read inside the block.
            using (LoadSystemWorker worker = new LoadSystemWorker(externalSystemPath, _tempFolderPath, _drivers)) {
                // The progress dialog offers a Cancel button and is parented to the application's
                // active form; worker results are read right after Start returns.
                ProgressDialog.Create(LanguageResources.GetString("Loading"), string.Format("{0}...", LanguageResources.GetString("Loading")),
                                                                        BackgroundChoiceButtons.Cancel, worker, true).Start(Infrastructure.ServicesManager.Get<Infrastructure.IApplicationController>().GetActiveForm());
                // On failure the dialog is closed; Close during construction does not leave the
                // constructor early.
                if (!worker.Succeeded) {
                    Close();
                }

                // Kept for the comparison in LoadSystems, which needs the external structure after
                // the worker is gone.
                _externalSystemStructure = worker.StorageElement;
            }
        }

        /// <summary>
        /// Loads the systems.
        /// </summary>
        private void LoadSystems() {
            try {
                // Looked up on every reload so the latest NodeHelpers are passed to the
                // comparison.
                General.ViewModule generalViewModule = ViewModulesCollection.Instance[generalViewModuleName] as General.ViewModule;

                // Compares the connected main system with the external structure and produces the
                // three models used by the trees.
                using (CompareSystemsWorker worker = new CompareSystemsWorker(_mainSystem, _externalSystemStructure, generalViewModule.NodeHelpers)) {
                    ProgressDialog.Create(LanguageResources.GetString("ComparingSystems"), string.Format("{0}...", LanguageResources.GetString("ComparingSystems")),
                                                                            BackgroundChoiceButtons.Cancel, worker, true).Start(Studio.Infrastructure.ServicesManager.Get<Studio.Infrastructure.IApplicationController>().GetActiveForm());
                    // A failed or cancelled comparison closes the dialog; whatever models the
                    // worker holds are still assigned below.
                    if (!worker.Succeeded) {
                        Close();
                    }

                    // All three models are replaced on every call, so tree nodes found before a
                    // reload are no longer attached to the new models.
                    tlvLeftSystemControl.Model = worker.MainSystemModel;
                    tlvStatusControl.Model = worker.StatusModel;
                    tlvRightSystemControl.Model = worker.ComparedSystemModel;
                    // Must run after the left model is assigned, since GetMainDiffNodes reads
                    // leftSystemModel and searches tlvLeftSystemControl.
                    diffMainSystemNodes = GetMainDiffNodes();
                }
                // Only the left tree is expanded directly here.
                tlvLeftSystemControl.ExpandAll();
            } catch (Exception e) {
                Trace.WriteLine(e.ToString(), "SystemSynchronizationDialog LoadSystems exception");
                Studio.Logger.EventLogger.Instance.WriteException(e);
                // Failures here leave the dialog open and only show the message, unlike connection
                // failures, which close it.
                string message = string.Format("{0}", LanguageResources.GetString("CouldNotReloadSystem")) +
                                    Environment.NewLine + string.Format("{0}: {1}", LanguageResources.GetString("Message"), e.Message);
                ShowError(message);
            }
        }

        /// <summary>
        /// Gets the list of main system nodes containing differences.
        /// </summary>
        /// <returns></returns>
        private List<Melrovex.TLV.Tree.TreeNodeAdv> GetMainDiffNodes() {
            // Walks the left model's flat list in order, keeps elements whose CompareEntry counts
            // as different, and maps each to its tree node by path. Elements whose node cannot be
            // found are dropped. For example, a flat list of root (NestedDiff), A (any other
            // status) and B (Diff) yields [root node, B node].
            List<Melrovex.TLV.Tree.TreeNodeAdv> diffNodes = new List<Melrovex.TLV.Tree.TreeNodeAdv>();
            // Returns an empty list before any model exists, which disables navigation in
            // UpdateButtons.
            if (leftSystemModel == null) {
                return diffNodes;
            }

            foreach (TLVElement element in leftSystemModel.FlatList) {
                CompareEntry entry = element.Tag as CompareEntry;
                if (entry != null && IsEntryDifferent(entry)) {
                    Melrovex.TLV.Tree.TreeNodeAdv node = tlvLeftSystemControl.FindNode(leftSystemModel.GetPath(element));
                    if (node != null) {
                        diffNodes.Add(node);
                    }
                }
            }

            return diffNodes;
        }

        /// <summary>
        /// Handles the FormClosing event of the OnSystemSynchronizationDialogFormClosing control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="FormClosingEventArgs"/> instance containing the event data.</param>
        private void OnSystemSynchronizationDialogFormClosing(object sender, FormClosingEventArgs e) {
            try {
                // The connection is closed before the temp folder is deleted. Any exception is
                // only logged, and the close is never cancelled.
                _mainSystem.CloseConnection();

                // Deletes the folder and everything inside it that LoadSystemWorker put there.
                if (!string.IsNullOrEmpty(_tempFolderPath)) {
                    Directory.Delete(_tempFolderPath, true);
                }
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "OnSystemSynchronizationDialogFormClosing Exception");
                EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Shows the error.
        /// </summary>
        /// <param name="message">The message.</param>
        private void ShowError(string message) {
            // Every error box is modal to the application's active form and uses the localized
            // "Error" caption.
            StudioMessageBox.Show(Infrastructure.ServicesManager.Get<Infrastructure.IApplicationController>().GetActiveForm(), message, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Handles the SelectionChanged event of the OnTreeSelectionChanged control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnTreeSelectionChanged(object sender, EventArgs e) {
            try {
                // Marks this as a user-driven change, so SelectNodes scrolls the new selection
                // into view.
                updateScrollPosition = true;
                // The sender can be any of the three trees; its selected entries are reapplied to
                // all three trees, including the sender itself.
                SelectRelatedElements(sender as TLVSyncControl);
                UpdateButtons();
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnTreeSelectionChanged exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            } finally {
                // Cleared in finally so a thrown exception cannot leave later programmatic
                // selections scrolling.
                updateScrollPosition = false;
            }
        }

        /// <summary>
        /// Selects the elements related to the selected rows of the given tree in all trees.
        /// </summary>
        /// <param name="tree">The tree.</param>
        private void SelectRelatedElements(TLVSyncControl tree) {
            // Entries come from the given tree's selection, whether or not they differ, and are
            // then selected in every tree.
            List<CompareEntry> entries = GetSelectedRowsCompareEntries(tree);
            SelectEntries(entries);
        }

        /// <summary>
        /// Handles the Cclick event of the OnCopyDifferenceClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnCopyDifferenceClick(object sender, EventArgs e) {
            try {
                // Only the left tree's selection is considered; selecting in the other trees
                // mirrors into it through OnTreeSelectionChanged.
                List<CompareEntry> selectedEntries = GetSelectedRowsCompareEntries(tlvLeftSystemControl);
                // Copying is skipped unless at least one selected entry is Diff, MainMissing or
                // NestedDiff.
                if (!IsAnyDifferenceSelected(selectedEntries)) {
                    return;
                }

                // The user confirms with a Yes/No warning box; any answer other than Yes leaves
                // both systems untouched.
                if (StudioMessageBox.Show(Infrastructure.ServicesManager.Get<Infrastructure.IApplicationController>().GetActiveForm(), LanguageResources.GetString("SynchronizeDifferenceIntoSystem"), LanguageResources.GetString("SynchronizeSystem"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes) {
                    // The entries captured before the reload drive both the copy and the later
                    // reselection, because LoadSystems replaces every model and node.
                    SyncToMain(selectedEntries);
                    LoadSystems();
                    // Restores the selection on the rebuilt trees before UpdateButtons reads it.
                    ReselectEntries(selectedEntries);
                    UpdateButtons();
                }
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnCopyDifferenceClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Reselects the nodes which were selected before the synchronization.
        /// </summary>
        /// <param name="entriesSelectedBeforeSync">The currently selected entries.</param>
        private void ReselectEntries(List<CompareEntry> entriesSelectedBeforeSync) {
            // Maps each old entry to the new right-tree node through its ComparedElement, found in
            // the rebuilt right model's flat list and then by path. Entries without a compared
            // element are skipped.
            List<Melrovex.TLV.Tree.TreeNodeAdv> nodes = new List<Melrovex.TLV.Tree.TreeNodeAdv>();
            foreach (CompareEntry selectedEntry in entriesSelectedBeforeSync) {
                if (selectedEntry != null && selectedEntry.ComparedElement != null) {
                    nodes.Add(tlvRightSystemControl.FindNode(rightSystemModel.GetPath(rightSystemModel.FindNodeInFlatList(selectedEntry.ComparedElement))));
                }
            }
            // Selects the nodes in the right tree with the selection handler detached, then the
            // next call copies that selection to the left and status trees.
            SelectNodes(tlvRightSystemControl, nodes);
            SelectRelatedElements(tlvRightSystemControl);
        }

        /// <summary>
        /// Handles the Click event of the OnCopyAllDifferencesClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnCopyAllDifferencesClick(object sender, EventArgs e) {
            try {
                // Guards on the left tree's first top-level node; an empty or unloaded tree makes
                // this a no-op.
                if (tlvLeftSystemControl.Root == null || tlvLeftSystemControl.Root.Children == null || tlvLeftSystemControl.Root.Children.Count < 1 || tlvLeftSystemControl.Root.Children[0] == null) {
                    return;
                }
                TLVElement element = tlvLeftSystemControl.Root.Children[0].Tag as TLVElement;
                if (element == null) {
                    return;
                }
                // The first top-level row's CompareEntry is the one entry handed to the
                // synchronization.
                CompareEntry rootEntry = element.Tag as CompareEntry;
                if (rootEntry == null) {
                    return;
                }

                // Captured before the sync so the user's selection can be restored after the
                // reload.
                List<CompareEntry> selectedEntries = GetSelectedRowsCompareEntries(tlvLeftSystemControl);

                if (StudioMessageBox.Show(Infrastructure.ServicesManager.Get<Infrastructure.IApplicationController>().GetActiveForm(), LanguageResources.GetString("SynchronizeAllDifferencesIntoSystem"), LanguageResources.GetString("SynchronizeSystem"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes) {
                    // Passes a one-item list holding the root entry instead of the current
                    // selection.
                    SyncToMain(new List<CompareEntry> { rootEntry });
                    LoadSystems();
                    ReselectEntries(selectedEntries);
                    UpdateButtons();
                }
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnCopyAllDifferencesClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Handles the Click event of the OnNextPreviousDifferenceClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnNextPreviousDifferenceClick(object sender, EventArgs e) {
            try {
                // The Next and Previous buttons share this handler; any sender other than the Next
                // button means moving backward.
                bool goForward = sender == tsbNextDifference;
                NextPreviousDifference(goForward);
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnNextPreviousDifferenceClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Selects the next or previous node on the left system control which differs from any node on the right system.
        /// </summary>
        /// <param name="goForward">if set to <c>true</c>, goes forward, otherwise goes backwards.</param>
        private void NextPreviousDifference(bool goForward) {
            try {
                // With no differences, navigation does nothing and the flag is never set.
                if (diffMainSystemNodes.Count <= 0) {
                    return;
                }

                // Makes the selection mirrored by OnTreeSelectionChanged scroll into view.
                updateScrollPosition = true;
                Melrovex.TLV.Tree.TreeNodeAdv node = tlvLeftSystemControl.SelectedNode;

                // With nothing selected, Next starts at the first difference and Previous at the
                // last.
                if (node == null) {
                    tlvLeftSystemControl.SelectedNode = goForward ? tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[0] : tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[diffMainSystemNodes.Count - 1];
                return;
                }

                TLVElement element = node.Tag as TLVElement;
                if(element == null) {
                    return;
                }

                var flatList = leftSystemModel.FlatList;
                if (flatList == null) {
                    return;
                }

                // Searches from the current element's position in the flat list, not from its
                // position in diffMainSystemNodes.
                TLVElement currentElement = FindNextDiffNode(element, flatList, goForward);

                // Wraps around at the ends. With differences at flat indexes 2, 5 and 9 and index
                // 9 selected, Next finds nothing beyond and jumps back to the node at index 2.
                if (currentElement == null) {
                    tlvLeftSystemControl.SelectedNode = goForward ? tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[0] : tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[diffMainSystemNodes.Count - 1];
                    return;
                }

                // Setting SelectedNode on the left tree is what reaches OnTreeSelectionChanged,
                // which mirrors the selection to the other trees.
                tlvLeftSystemControl.SelectedNode = tlvLeftSystemControl.FindNode(leftSystemModel.GetPath(currentElement));
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog NextPreviousDifference exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            } finally {
                updateScrollPosition = false;
            }
        }

        /// <summary>
        /// Recursive algorithm for finding the next node on the left system control which differs from any node on the right system.
        /// </summary>
        /// <param name="currentElement">Current node.</param>
        /// <param name="flatList">Flat list of all nodes.</param>
        /// <param name="goForward">if set to <c>true</c> goes forwards, otherwise goes backwards.</param>
        /// <returns>The different node if exists, otherwise null.</returns>
        private TLVElement FindNextDiffNode(TLVElement currentElement, System.Collections.ObjectModel.ReadOnlyCollection<TLVElement> flatList, bool goForward) {
            // Steps one element at a time in the given direction and recurses until it hits a
            // different, visible element, leaving one stack frame per element passed.
            int currentIndex = flatList.IndexOf(currentElement);

            // An element missing from the flat list ends the search with null, which the caller
            // treats like running off an end.
            if (currentIndex == -1) {
                return null;
            }

            int index = -1;
            // For example, currentIndex 3 checks index 4 going forward and index 2 going backward.
            index = goForward ? currentIndex + 1 : currentIndex - 1;
            // Leaving either end returns null, which the caller turns into a wrap-around.
            if (index >= flatList.Count || index < 0) {
                return null;
            }

            TLVElement element = flatList[index];
            if (element == null) {
                return null;
            }
            CompareEntry entry = element.Tag as CompareEntry;
            // An element without a CompareEntry ends the search with null instead of being
            // skipped.
            if (entry == null) {
                return null;
            }

            // Hidden different elements are stepped over, and so is every non-different element.
            if (IsEntryDifferent(entry) && element.IsHidden == false) {
                return element;
            } else {
                return FindNextDiffNode(element, flatList, goForward);
            }
        }

        /// <summary>
        /// Handles the Click event of the OnFirstDifferenceClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnFirstDifferenceClick(object sender, EventArgs e) {
            try {
                // Set before the empty check so the finally block resets it on every path.
                updateScrollPosition = true;
                if (diffMainSystemNodes.Count <= 0) {
                    return;
                }
                // Jumps to the first entry of the difference list regardless of the current
                // selection; OnTreeSelectionChanged then mirrors it.
                tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[0];
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnFirstDifferenceClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            } finally {
                updateScrollPosition = false;
            }
        }

        /// <summary>
        /// Handles the Click event of the OnLastDifferenceClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnLastDifferenceClick(object sender, EventArgs e) {
            try {
                updateScrollPosition = true;
                if (diffMainSystemNodes.Count <= 0) {
                    return;
                }
                // Jumps to the last entry of the difference list, the one latest in flat-list
                // order.
                tlvLeftSystemControl.SelectedNode = diffMainSystemNodes[diffMainSystemNodes.Count - 1];
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnLastDifferenceClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            } finally {
                updateScrollPosition = false;
            }
        }


        /// <summary>
        /// Brings selected difference to view.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnCurrentDifferenceClick(object sender, EventArgs e) {
            try {
                // Unlike GetSelectedRowsCompareEntries, this keeps only selected rows whose
                // entries count as different.
                List<CompareEntry> entries = GetSelectedDifferences(tlvLeftSystemControl);
                if (entries == null || entries.Count < 1) {
                    return;
                }
                // Only the first selected difference is used; each tree's model finds the matching
                // element, and its node is then found by path.
                Melrovex.TLV.Tree.TreeNodeAdv left  = tlvLeftSystemControl.FindNode(leftSystemModel.GetPath (leftSystemModel.FindNodeInFlatList(entries[0])));
                Melrovex.TLV.Tree.TreeNodeAdv status= tlvStatusControl.FindNode(statusTreeModel.GetPath(statusTreeModel.FindNodeInFlatList(entries[0])));
                Melrovex.TLV.Tree.TreeNodeAdv right = tlvRightSystemControl.FindNode(rightSystemModel.GetPath(rightSystemModel.FindNodeInFlatList(entries[0])));

                // Each tree is scrolled on its own so the row is visible in all three trees.
                tlvLeftSystemControl.EnsureVisible(left);
                tlvRightSystemControl.EnsureVisible(right);
                tlvStatusControl.EnsureVisible(status);

                // Records the right tree's resulting position so the next SelectEntries keeps this
                // scroll rather than restoring an older one.
                mainScrollPosition = tlvRightSystemControl.GetVScrollBarPosition();
            } catch (Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnCurrentDifferenceClick exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Synchronizes the selected entries
        /// </summary>
        /// <param name="selectedEntries">The selected entries.</param>
        private void SyncToMain(List<CompareEntry> selectedEntries) {
            // A null or empty list returns without running a worker or showing a dialog.
            if (selectedEntries == null || selectedEntries.Count < 1) {
                return;
            }

            // The worker writes the given entries into the main system through _mainSystem; it is
            // disposed when the dialog returns.
            using (SynchronizeSystemsWorker worker = new SynchronizeSystemsWorker(selectedEntries, _mainSystem)) {
                ProgressDialog dialog = ProgressDialog.Create(LanguageResources.GetString("Synchronizing"), string.Format("{0}...", LanguageResources.GetString("Synchronizing")), worker);
                // The progress dialog closes itself on success but stays open after an error or a
                // cancel, so the user can see the outcome.
                dialog.AutoClose = true;
                dialog.AutoCloseOnErrorFinish = false;
                dialog.CloseOnCancel = false;
                dialog.CloseOnCanceled = false;
                dialog.Start(Studio.Infrastructure.ServicesManager.Get<Infrastructure.IApplicationController>().GetActiveForm());
            }
        }

        /// <summary>
        /// Handles the Click event of the OnCloseClick control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnCloseClick(object sender, EventArgs e) {
            // Triggers FormClosing, which disconnects the main system and removes the temp folder.
            Close();
        }

        /// <summary>
        /// Method keeps the same vertical scroll position on all controls
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnRightSystemControlVScroll(object sender, ScrollEventArgs e) {
            // Horizontal scrolling is ignored; only vertical movement of the right tree is copied
            // to the left and status trees, which have no vertical scrollbar of their own.
            if (e.ScrollOrientation == ScrollOrientation.VerticalScroll) {
                tlvLeftSystemControl.SetVScrollPosition(e.NewValue);
                tlvStatusControl.SetVScrollPosition(e.NewValue);
                // Remembered so later selections restore the position the user scrolled to.
                mainScrollPosition = e.NewValue;
            }
        }

        /// <summary>
        /// Handles the MouseWheel event of the TlvRightSystemControl control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
        private void TlvRightSystemControl_MouseWheel(object sender, MouseEventArgs e) {
            // Wheel scrolling only records the right tree's position; it does not move the other
            // trees here.
            mainScrollPosition = tlvRightSystemControl.GetVScrollBarPosition();
        }

        /// <summary>
        /// Handles key pressing (hotkeys for toolbar items)
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="KeyEventArgs"/> instance containing the event data.</param>
        private void OnKeyDown(object sender, KeyEventArgs e) {
            // Only Alt combinations are handled; plain keys reach the trees unchanged.
            if (e.Alt) {
                switch (e.KeyCode) {
                    // Copy difference
                case Keys.Left:
                    // The click handlers ignore sender and arguments, so a fresh EventArgs is
                    // enough.
                    OnCopyDifferenceClick(sender, new EventArgs());
                    break;

                    // Next difference
                case Keys.Down:
                    // Calls NextPreviousDifference directly, because the shared click handler
                    // chooses the direction from the sender.
                    NextPreviousDifference(true);
                    break;

                    // Previous difference
                case Keys.Up:
                    NextPreviousDifference(false);
                    break;

                    // First difference
                case Keys.Home:
                    OnFirstDifferenceClick(sender, new EventArgs());
                    break;

                    // Current difference
                case Keys.Enter:
                    OnCurrentDifferenceClick(sender, new EventArgs());
                    break;

                    // Last difference
                case Keys.End:
                    OnLastDifferenceClick(sender, new EventArgs());
                    break;

                // Alt+Right is matched but does nothing beyond being marked handled.
                case Keys.Right:
                    break;
                }
                // Set for every Alt key, including ones not listed in the switch.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing) {
            // Only designer components are released here; the connection and temp folder are
            // handled in the FormClosing handler.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion Event handlers

        #region Private methods

        /// <summary>
        /// Gets the selected rows from the tree.
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <returns>List of CompareEntries</returns>
        private List<CompareEntry> GetSelectedRowsCompareEntries(TLVSyncControl tree) {
            // Maps each selected node to its element's CompareEntry, skipping nodes without one.
            // Entries are kept whatever their status; a null tree or selection gives an empty
            // list.
            List<CompareEntry> tags = new List<CompareEntry>();
            if (tree == null || tree.SelectedNodes == null) {
                return tags;
            }

            foreach (var node in tree.SelectedNodes) {
                TLVElement element = node.Tag as TLVElement;
                if (element != null) {
                    CompareEntry entry = element.Tag as CompareEntry;
                    if (entry != null) {
                        tags.Add(entry);
                    }
                }
            }

            return tags;
        }

        /// <summary>
        ///  Tries to get the different entries from the selected differences.
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <returns></returns>
        private List<CompareEntry> GetSelectedDifferences(TLVSyncControl tree) {
            // Scans every node and keeps those that are selected and whose entry counts as
            // different; a null tree gives an empty list.
            List<CompareEntry> selectedDiffEntries = new List<CompareEntry>();
            if (tree == null || tree.AllNodes == null) {
                return selectedDiffEntries;
            }

            foreach(Melrovex.TLV.Tree.TreeNodeAdv node in tree.AllNodes) {
                if (node.IsSelected) {
                    TLVElement element = node.Tag as TLVElement;
                    if(element != null) {
                        CompareEntry entry = element.Tag as CompareEntry;
                        if(entry != null && IsEntryDifferent(entry)) {
                            selectedDiffEntries.Add(entry);
                        }
                    }
                }
            }
            return selectedDiffEntries;
        }

        /// <summary>
        /// Selects nodes in corresponding trees by the provided compare entries list. If list is empty/null deselects all nodes.
        /// </summary>
        /// <param name="entries">All selected nodes corresponding entries.</param>
        private void SelectEntries(List<CompareEntry> entries) {
            // Each tree is matched through its own model, because one CompareEntry maps to a
            // different element in each model. An empty list clears all three selections.
            SelectNodes(tlvLeftSystemControl, entries, leftSystemModel);
            SelectNodes(tlvStatusControl, entries, statusTreeModel);
            SelectNodes(tlvRightSystemControl, entries, rightSystemModel);

            // Applied after selecting, because SelectNodes may have refreshed mainScrollPosition
            // during a user-driven change; all three trees then share one offset.
            tlvStatusControl.SetVScrollPosition(mainScrollPosition);
            tlvLeftSystemControl.SetVScrollPosition(mainScrollPosition);
            tlvRightSystemControl.SetVScrollPosition(mainScrollPosition);
        }

        /// <summary>
        /// Selects nodes of tree in provided list
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <param name="nodes">The list of nodes.</param>
        private void SelectNodes(TLVSyncControl tree, ICollection<CompareEntry> entries, TLVSyncModel model) {
            // Selects the rows matching the given entries, found through the model by path.
            // Entries with no node are skipped.
            if (tree == null) {
                return;
            }

            // An empty entry list or a missing model clears the tree's selection instead.
            if (entries == null || entries.Count < 1 || model == null) {
                ChangeSelection(tree, null);
                return;
            }

            // Detached while selecting, so changing selection here cannot re-enter
            // OnTreeSelectionChanged and bounce selections between the trees.
            tree.SelectionChanged -= OnTreeSelectionChanged;

            var tlvTree = tree as Melrovex.TLV.Tree.TreeListView;
            // Starts from an empty selection so only the given entries end up selected.
            tlvTree.ClearSelection();

            foreach (CompareEntry entry in entries) {
                //Selecting row
                Melrovex.TLV.Tree.TreeNodeAdv node = tlvTree.FindNode(model.GetPath(model.FindNodeInFlatList(entry)));
                if (node != null) {
                    node.IsSelected = true;
                }
            }

            // Reattached after the loop, so later user clicks are mirrored again.
            tree.SelectionChanged += OnTreeSelectionChanged;

            // Only user-driven changes scroll. The position is read back from the right tree,
            // whose scroll value is the one shared across all three.
            if (updateScrollPosition) {
                tlvTree.EnsureVisible(tlvTree.SelectedNode);
                mainScrollPosition = tlvRightSystemControl.GetVScrollBarPosition();
            }
        }

        /// <summary>
        /// Selects nodes on provided tree.
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <param name="nodes">The list of nodes.</param>
        private void SelectNodes(TLVSyncControl tree, ICollection<Melrovex.TLV.Tree.TreeNodeAdv> nodes) {
            // Same steps as the entry-based overload, but for nodes already resolved in this tree;
            // an empty list clears the selection.
            if (tree == null) {
                return;
            }

            if (nodes == null || nodes.Count < 1) {
                ChangeSelection(tree, null);
                return;
            }

            // The handler is detached for the same reason as in the other overload: to stop
            // selection changes from re-entering and looping.
            tree.SelectionChanged -= OnTreeSelectionChanged;

            var tlvTree = tree as Melrovex.TLV.Tree.TreeListView;
            tlvTree.ClearSelection();

            foreach (Melrovex.TLV.Tree.TreeNodeAdv node in nodes) {
                node.IsSelected = true;
            }

            tree.SelectionChanged += OnTreeSelectionChanged;

            // As in the other overload, scrolling happens only during user-driven changes, and the
            // right tree's position is recorded.
            if (updateScrollPosition) {
                tlvTree.EnsureVisible(tlvTree.SelectedNode);
                mainScrollPosition = tlvRightSystemControl.GetVScrollBarPosition();
            }
        }

        /// <summary>
        /// Changes selection on tree.
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <param name="node">The node.</param>
        private void ChangeSelection(TLVSyncControl tree, Melrovex.TLV.Tree.TreeNodeAdv node) {
            // Sets a single selected node (null clears the selection) with the selection handler
            // detached so no mirroring happens.
            tree.SelectionChanged -= OnTreeSelectionChanged;

            var tlvTree = tree as Melrovex.TLV.Tree.TreeListView;
            tlvTree.SelectedNode = node;

            tree.SelectionChanged += OnTreeSelectionChanged;
        }

        /// <summary>
        /// Updates the buttons.
        /// </summary>
        private void UpdateButtons() {
            // The && checks below only index diffMainSystemNodes when it is non-empty.
            bool areThereDifferences = diffMainSystemNodes.Count > 0;

            // Copy is enabled only when a selected left row is different; Current Difference
            // follows the same state.
            tsbCopyDifference.Enabled = IsAnyDifferenceSelected(GetSelectedRowsCompareEntries(tlvLeftSystemControl));
            tsbCopyAllDifferences.Enabled = areThereDifferences;
            tsbNextDifference.Enabled = areThereDifferences;
            tsbPreviousDifference.Enabled = areThereDifferences;
            // With differences [n1, n2] and n1 selected, First is disabled and Last stays enabled.
            tsbFirstDifference.Enabled = areThereDifferences && tlvLeftSystemControl.SelectedNode != diffMainSystemNodes[0];
            tsbLastDifference.Enabled = areThereDifferences && tlvLeftSystemControl.SelectedNode != diffMainSystemNodes[diffMainSystemNodes.Count - 1];
            tsbCurrentDifference.Enabled = tsbCopyDifference.Enabled;
        }

        /// <summary>
        /// Determines whether any of the selected rows contains difference.
        /// </summary>
        /// <param name="entries">The tags.</param>
        /// <returns>
        ///   <c>true</c> if any of the selected rows contains difference; otherwise, <c>false</c>.
        /// </returns>
        private bool IsAnyDifferenceSelected(IEnumerable<CompareEntry> entries) {
            // Returns at the first different entry; an empty sequence gives false.
            foreach (CompareEntry entry in entries) {
                if (IsEntryDifferent(entry)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Determines whether the specified entry is different.
        /// </summary>
        /// <param name="entry">The entry.</param>
        /// <returns>
        ///   <c>true</c> if the specified entry is different; otherwise, <c>false</c>.
        /// </returns>
        private bool IsEntryDifferent(CompareEntry entry) {
            // Diff, MainMissing and NestedDiff count as differences; null and every other status
            // do not.
            return entry != null && (entry.Status == CompareStatus.Diff || entry.Status == CompareStatus.MainMissing || entry.Status == CompareStatus.NestedDiff);
        }

        /// <summary>
        /// Handles the OnNodeExpanded event of the TreeListView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="TreeViewAdvEventArgs"/> instance containing the event data.</param>
        private void OnNodeExpanded(object sender, Melrovex.TLV.Tree.TreeViewAdvEventArgs e) {
            // Mirrors an expansion: the expanded row's CompareEntry is located in each model and
            // tree.
            TLVElement element = e.Node.Tag as TLVElement;
            if (element == null) {
                return;
            }
            CompareEntry entry = element.Tag as CompareEntry;
            if (entry == null) {
                return;
            }
            // Before LoadSystems assigns the models there is nothing to mirror.
            if (leftSystemModel == null || rightSystemModel == null || statusTreeModel == null) {
                return;
            }
            Melrovex.TLV.Tree.TreeNodeAdv leftNode = tlvLeftSystemControl.FindNode(leftSystemModel.GetPath(leftSystemModel.FindNodeInFlatList(entry)));
            Melrovex.TLV.Tree.TreeNodeAdv statusNode = tlvStatusControl.FindNode(statusTreeModel.GetPath(statusTreeModel.FindNodeInFlatList(entry)));
            Melrovex.TLV.Tree.TreeNodeAdv rightNode = tlvRightSystemControl.FindNode(rightSystemModel.GetPath(rightSystemModel.FindNodeInFlatList(entry)));

            // If any tree lacks a matching node, none of the trees is expanded.
            if (leftNode == null || statusNode == null || rightNode == null) {
                return;
            }

            ExpandNode(leftNode, tlvLeftSystemControl);
            ExpandNode(statusNode, tlvStatusControl);
            ExpandNode(rightNode, tlvRightSystemControl);
        }

        /// <summary>
        /// Handles the OnNodeExpanded event of the TreeListView control.
        /// </summary>
        /// <param name="node">The Node adv.</param>
        /// <param name="container">The TreeListView control.</param>
        private void ExpandNode(Melrovex.TLV.Tree.TreeNodeAdv node, TLVSyncControl container) {
            // Detached around Expand so that expanding the matching nodes does not trigger this
            // mirroring again.
            container.Expanded -= OnNodeExpanded;
            node.Expand();
            container.Expanded += OnNodeExpanded;
        }

        /// <summary>
        /// Handles the OnNodeCollapsed event of the TreeListView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="TreeViewAdvEventArgs"/> instance containing the event data.</param>
        private void OnNodeCollapsed(object sender, Melrovex.TLV.Tree.TreeViewAdvEventArgs e) {
            try {
                // Mirrors a collapse from any tree onto the matching rows of all three trees.
                TLVElement element = e.Node.Tag as TLVElement;
                if (element == null) {
                    return;
                }
                CompareEntry entry = element.Tag as CompareEntry;
                if (entry == null) {
                    return;
                }
                // This first pass looks up and collapses the three nodes directly, with the
                // handlers still attached.
                if (leftSystemModel != null && rightSystemModel != null && statusTreeModel != null) {
                    tlvLeftSystemControl.FindNode(leftSystemModel.GetPath(leftSystemModel.FindNodeInFlatList(entry))).Collapse();
                    tlvStatusControl.FindNode(statusTreeModel.GetPath(statusTreeModel.FindNodeInFlatList(entry))).Collapse();
                    tlvRightSystemControl.FindNode(rightSystemModel.GetPath(rightSystemModel.FindNodeInFlatList(entry))).Collapse();
                }
                // The nodes are looked up again; if any is missing, the detached collapse below is
                // skipped.
                Melrovex.TLV.Tree.TreeNodeAdv leftNode = tlvLeftSystemControl.FindNode(leftSystemModel.GetPath(leftSystemModel.FindNodeInFlatList(entry)));
                Melrovex.TLV.Tree.TreeNodeAdv statusNode = tlvStatusControl.FindNode(statusTreeModel.GetPath(statusTreeModel.FindNodeInFlatList(entry)));
                Melrovex.TLV.Tree.TreeNodeAdv rightNode = tlvRightSystemControl.FindNode(rightSystemModel.GetPath(rightSystemModel.FindNodeInFlatList(entry)));

                if (leftNode == null || statusNode == null || rightNode == null) {
                    return;
                }

                // Collapses each node with its tree's Collapsed handler detached.
                CollapseNode(leftNode, tlvLeftSystemControl);
                CollapseNode(statusNode, tlvStatusControl);
                CollapseNode(rightNode, tlvRightSystemControl);
            } catch(Exception exception) {
                Trace.WriteLine(exception.ToString(), "SystemSynchronizationDialog OnTreeSelectionChanged exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Handles the OnNodeCollapsed event of the TreeListView control.
        /// </summary>
        /// <param name="node">The node.</param>
        /// <param name="container">The TreeListView control.</param>
        private void CollapseNode(Melrovex.TLV.Tree.TreeNodeAdv node, TLVSyncControl container) {
            // Detached around Collapse so the mirrored collapse does not re-enter OnNodeCollapsed.
            container.Collapsed -= OnNodeCollapsed;
            node.Collapse();
            container.Collapsed += OnNodeCollapsed;
        }

        #endregion Private methods

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SystemSynchronizationDialog));
            this.mImagesForTree = new System.Windows.Forms.ImageList(this.components);
            this.mToolStrip = new System.Windows.Forms.ToolStrip();
            this.tsbCopyDifference = new System.Windows.Forms.ToolStripButton();
            this.tsbCopyAllDifferences = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbNextDifference = new System.Windows.Forms.ToolStripButton();
            this.tsbPreviousDifference = new System.Windows.Forms.ToolStripButton();
            this.tsbFirstDifference = new System.Windows.Forms.ToolStripButton();
            this.tsbCurrentDifference = new System.Windows.Forms.ToolStripButton();
            this.tsbLastDifference = new System.Windows.Forms.ToolStripButton();
            this.mTitlePanel = new System.Windows.Forms.StatusStrip();
            this.mTitleIcon = new System.Windows.Forms.ToolStripStatusLabel();
            this.mLabelCategory = new System.Windows.Forms.ToolStripStatusLabel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tlvLeftSystemControl = new Studio.View.Module.General.TLV.Controls.TLVSyncControl();
            this.mSourcePath = new System.Windows.Forms.TextBox();
            this.tlvRightSystemControl = new Studio.View.Module.General.TLV.Controls.TLVSyncControl();
            this.mExternalPath = new System.Windows.Forms.TextBox();
            this.tlvStatusControl = new Studio.View.Module.General.TLV.Controls.TLVSyncControl();
            this.mButtonsPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mCloseButton = new System.Windows.Forms.Button();
            this.mToolStrip.SuspendLayout();
            this.mTitlePanel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.mButtonsPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mImagesForTree
            // 
            this.mImagesForTree.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mImagesForTree.ImageStream")));
            this.mImagesForTree.TransparentColor = System.Drawing.Color.Transparent;
            this.mImagesForTree.Images.SetKeyName(0, "");
            this.mImagesForTree.Images.SetKeyName(1, "system16.png");
            this.mImagesForTree.Images.SetKeyName(2, "substation16.png");
            this.mImagesForTree.Images.SetKeyName(3, "Voltage.png");
            this.mImagesForTree.Images.SetKeyName(4, "bay16.png");
            this.mImagesForTree.Images.SetKeyName(5, "");
            this.mImagesForTree.Images.SetKeyName(6, "database_section.png");
            this.mImagesForTree.Images.SetKeyName(7, "");
            this.mImagesForTree.Images.SetKeyName(8, "");
            this.mImagesForTree.Images.SetKeyName(9, "");
            this.mImagesForTree.Images.SetKeyName(10, "");
            this.mImagesForTree.Images.SetKeyName(11, "");
            this.mImagesForTree.Images.SetKeyName(12, "");
            this.mImagesForTree.Images.SetKeyName(13, "");
            this.mImagesForTree.Images.SetKeyName(14, "");
            this.mImagesForTree.Images.SetKeyName(15, "");
            this.mImagesForTree.Images.SetKeyName(16, "");
            this.mImagesForTree.Images.SetKeyName(17, "");
            this.mImagesForTree.Images.SetKeyName(18, "");
            this.mImagesForTree.Images.SetKeyName(19, "");
            this.mImagesForTree.Images.SetKeyName(20, "");
            this.mImagesForTree.Images.SetKeyName(21, "");
            this.mImagesForTree.Images.SetKeyName(22, "");
            this.mImagesForTree.Images.SetKeyName(23, "");
            this.mImagesForTree.Images.SetKeyName(24, "");
            this.mImagesForTree.Images.SetKeyName(25, "");
            this.mImagesForTree.Images.SetKeyName(26, "system16g.png");
            this.mImagesForTree.Images.SetKeyName(27, "");
            this.mImagesForTree.Images.SetKeyName(28, "");
            this.mImagesForTree.Images.SetKeyName(29, "networkConnections.png");
            this.mImagesForTree.Images.SetKeyName(30, "");
            this.mImagesForTree.Images.SetKeyName(31, "DocumentHS.png");
            this.mImagesForTree.Images.SetKeyName(32, "DocumentBrokenHS.png");
            this.mImagesForTree.Images.SetKeyName(33, "DocumentReadOnlyHS.png");
            // 
            // mToolStrip
            // 
            this.mToolStrip.AutoSize = false;
            this.mToolStrip.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.mToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbCopyDifference,
            this.tsbCopyAllDifferences,
            this.toolStripSeparator1,
            this.tsbNextDifference,
            this.tsbPreviousDifference,
            this.tsbFirstDifference,
            this.tsbCurrentDifference,
            this.tsbLastDifference});
            this.mToolStrip.Location = new System.Drawing.Point(0, 64);
            this.mToolStrip.Margin = new System.Windows.Forms.Padding(3);
            this.mToolStrip.Name = "mToolStrip";
            this.mToolStrip.Size = new System.Drawing.Size(784, 35);
            this.mToolStrip.TabIndex = 0;
            this.mToolStrip.Text = "mToolStrip";
            // 
            // tsbCopyDifference
            // 
            this.tsbCopyDifference.AutoSize = false;
            this.tsbCopyDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCopyDifference.Enabled = false;
            this.tsbCopyDifference.Image = Properties.Resources.LeftArrowHS;
            this.tsbCopyDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCopyDifference.Margin = new System.Windows.Forms.Padding(3, 1, 0, 2);
            this.tsbCopyDifference.Name = "tsbCopyDifference";
            this.tsbCopyDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbCopyDifference.Text = "tsbCopyDifference";
            this.tsbCopyDifference.Click += new System.EventHandler(this.OnCopyDifferenceClick);
            // 
            // tsbCopyAllDifferences
            // 
            this.tsbCopyAllDifferences.AutoSize = false;
            this.tsbCopyAllDifferences.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCopyAllDifferences.Enabled = false;
            this.tsbCopyAllDifferences.Image = Properties.Resources.DoubleLeftArrowHS;
            this.tsbCopyAllDifferences.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCopyAllDifferences.Name = "tsbCopyAllDifferences";
            this.tsbCopyAllDifferences.Size = new System.Drawing.Size(32, 32);
            this.tsbCopyAllDifferences.Text = "tsbCopyAllDifferences";
            this.tsbCopyAllDifferences.Click += new System.EventHandler(this.OnCopyAllDifferencesClick);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 35);
            // 
            // tsbNextDifference
            // 
            this.tsbNextDifference.AutoSize = false;
            this.tsbNextDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbNextDifference.Enabled = false;
            this.tsbNextDifference.Image = Properties.Resources.GoToNextRecord;
            this.tsbNextDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbNextDifference.Name = "tsbNextDifference";
            this.tsbNextDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbNextDifference.Text = "tsbNextDifference";
            this.tsbNextDifference.Click += new System.EventHandler(this.OnNextPreviousDifferenceClick);
            // 
            // tsbPreviousDifference
            // 
            this.tsbPreviousDifference.AutoSize = false;
            this.tsbPreviousDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbPreviousDifference.Enabled = false;
            this.tsbPreviousDifference.Image = Properties.Resources.GoToPreviousRecord;
            this.tsbPreviousDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbPreviousDifference.Name = "tsbPreviousDifference";
            this.tsbPreviousDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbPreviousDifference.Text = "tsbPreviousDifference";
            this.tsbPreviousDifference.Click += new System.EventHandler(this.OnNextPreviousDifferenceClick);
            // 
            // tsbFirstDifference
            // 
            this.tsbFirstDifference.AutoSize = false;
            this.tsbFirstDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbFirstDifference.Enabled = false;
            this.tsbFirstDifference.Image = Properties.Resources.MoveFirstHS;
            this.tsbFirstDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbFirstDifference.Name = "tsbFirstDifference";
            this.tsbFirstDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbFirstDifference.Text = "tsbFirstDifference";
            this.tsbFirstDifference.Click += new System.EventHandler(this.OnFirstDifferenceClick);
            // 
            // tsbCurrentDifference
            // 
            this.tsbCurrentDifference.AutoSize = false;
            this.tsbCurrentDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCurrentDifference.Enabled = false;
            this.tsbCurrentDifference.Image = Properties.Resources.CurrentDifference;
            this.tsbCurrentDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCurrentDifference.Name = "tsbCurrentDifference";
            this.tsbCurrentDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbCurrentDifference.Text = "tsbCurrentDifference";
            this.tsbCurrentDifference.Click += new System.EventHandler(this.OnCurrentDifferenceClick);
            // 
            // tsbLastDifference
            // 
            this.tsbLastDifference.AutoSize = false;
            this.tsbLastDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbLastDifference.Enabled = false;
            this.tsbLastDifference.Image = Properties.Resources.MoveLastHS;
            this.tsbLastDifference.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbLastDifference.Name = "tsbLastDifference";
            this.tsbLastDifference.Size = new System.Drawing.Size(32, 32);
            this.tsbLastDifference.Text = "tsbLastDifference";
            this.tsbLastDifference.Click += new System.EventHandler(this.OnLastDifferenceClick);
            // 
            // mTitlePanel
            // 
            this.mTitlePanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTitlePanel.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitlePanel.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTitleIcon,
            this.mLabelCategory});
            this.mTitlePanel.Location = new System.Drawing.Point(0, 0);
            this.mTitlePanel.MinimumSize = new System.Drawing.Size(0, 64);
            this.mTitlePanel.Name = "mTitlePanel";
            this.mTitlePanel.Size = new System.Drawing.Size(784, 64);
            this.mTitlePanel.SizingGrip = false;
            this.mTitlePanel.TabIndex = 0;
            this.mTitlePanel.Text = "mTitlePanel";
            // 
            // mTitleIcon
            // 
            this.mTitleIcon.Image = Properties.Resources.Gear;
            this.mTitleIcon.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.mTitleIcon.Margin = new System.Windows.Forms.Padding(10, 3, 3, 2);
            this.mTitleIcon.Name = "mTitleIcon";
            this.mTitleIcon.Size = new System.Drawing.Size(32, 59);
            // 
            // mLabelCategory
            // 
            this.mLabelCategory.Name = "mLabelCategory";
            this.mLabelCategory.Size = new System.Drawing.Size(724, 59);
            this.mLabelCategory.Spring = true;
            this.mLabelCategory.Text = "System Synchronization";
            this.mLabelCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.Controls.Add(this.tlvLeftSystemControl, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mSourcePath, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.tlvRightSystemControl, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.mExternalPath, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.tlvStatusControl, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.mButtonsPanel, 1, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 99);
            this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(784, 462);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // tlvLeftSystemControl
            // 
            this.tlvLeftSystemControl.BackColor = System.Drawing.SystemColors.Window;
            this.tlvLeftSystemControl.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.tlvLeftSystemControl.DefaultToolTipProvider = null;
            this.tlvLeftSystemControl.DisableDefaultAppKeyBehaviour = false;
            this.tlvLeftSystemControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlvLeftSystemControl.DragDropMarkColor = System.Drawing.Color.Black;
            this.tlvLeftSystemControl.FullRowSelect = true;
            this.tlvLeftSystemControl.LineColor = System.Drawing.SystemColors.ControlDark;
            this.tlvLeftSystemControl.Location = new System.Drawing.Point(7, 27);
            this.tlvLeftSystemControl.Margin = new System.Windows.Forms.Padding(0);
            this.tlvLeftSystemControl.Model = null;
            this.tlvLeftSystemControl.Name = "tlvLeftSystemControl";
            this.tlvLeftSystemControl.SelectedNode = null;
            this.tlvLeftSystemControl.SelectionMode = Melrovex.TLV.Tree.TreeSelectionMode.Multi;
            this.tlvLeftSystemControl.ShowHorizontalScrollbar = false;
            this.tlvLeftSystemControl.ShowNodeToolTips = true;
            this.tlvLeftSystemControl.ShowVerticalScrollbar = false;
            this.tlvLeftSystemControl.Size = new System.Drawing.Size(365, 399);
            this.tlvLeftSystemControl.TabIndex = 7;
            this.tlvLeftSystemControl.Text = "tlvLeftSystemControl";
            this.tlvLeftSystemControl.TreeViewMarginTop = 2;
            this.tlvLeftSystemControl.SelectionChanged += new System.EventHandler(this.OnTreeSelectionChanged);
            this.tlvLeftSystemControl.Collapsed += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeCollapsed);
            this.tlvLeftSystemControl.Expanded += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeExpanded);
            this.tlvLeftSystemControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // mSourcePath
            // 
            this.mSourcePath.BackColor = System.Drawing.SystemColors.InactiveCaption;
            this.mSourcePath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSourcePath.Enabled = false;
            this.mSourcePath.Location = new System.Drawing.Point(7, 7);
            this.mSourcePath.Margin = new System.Windows.Forms.Padding(0);
            this.mSourcePath.Name = "mSourcePath";
            this.mSourcePath.Size = new System.Drawing.Size(365, 20);
            this.mSourcePath.TabIndex = 5;
            // 
            // tlvRightSystemControl
            // 
            this.tlvRightSystemControl.BackColor = System.Drawing.SystemColors.Window;
            this.tlvRightSystemControl.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.tlvRightSystemControl.DefaultToolTipProvider = null;
            this.tlvRightSystemControl.DisableDefaultAppKeyBehaviour = false;
            this.tlvRightSystemControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlvRightSystemControl.DragDropMarkColor = System.Drawing.Color.Black;
            this.tlvRightSystemControl.FullRowSelect = true;
            this.tlvRightSystemControl.LineColor = System.Drawing.SystemColors.ControlDark;
            this.tlvRightSystemControl.Location = new System.Drawing.Point(412, 27);
            this.tlvRightSystemControl.Margin = new System.Windows.Forms.Padding(0);
            this.tlvRightSystemControl.Model = null;
            this.tlvRightSystemControl.Name = "tlvRightSystemControl";
            this.tlvRightSystemControl.SelectedNode = null;
            this.tlvRightSystemControl.SelectionMode = Melrovex.TLV.Tree.TreeSelectionMode.Multi;
            this.tlvRightSystemControl.ShowHorizontalScrollbar = false;
            this.tlvRightSystemControl.ShowNodeToolTips = true;
            this.tlvRightSystemControl.Size = new System.Drawing.Size(365, 399);
            this.tlvRightSystemControl.TabIndex = 8;
            this.tlvRightSystemControl.Text = "tlvRightSystemControl";
            this.tlvRightSystemControl.TreeViewMarginTop = 2;
            this.tlvRightSystemControl.VScroll += new System.Windows.Forms.ScrollEventHandler(this.OnRightSystemControlVScroll);
            this.tlvRightSystemControl.SelectionChanged += new System.EventHandler(this.OnTreeSelectionChanged);
            this.tlvRightSystemControl.Collapsed += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeCollapsed);
            this.tlvRightSystemControl.Expanded += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeExpanded);
            this.tlvRightSystemControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.tlvRightSystemControl.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.TlvRightSystemControl_MouseWheel);
            // 
            // mExternalPath
            // 
            this.mExternalPath.BackColor = System.Drawing.SystemColors.InactiveCaption;
            this.mExternalPath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExternalPath.Enabled = false;
            this.mExternalPath.Location = new System.Drawing.Point(412, 7);
            this.mExternalPath.Margin = new System.Windows.Forms.Padding(0);
            this.mExternalPath.Name = "mExternalPath";
            this.mExternalPath.Size = new System.Drawing.Size(365, 20);
            this.mExternalPath.TabIndex = 6;
            // 
            // tlvStatusControl
            // 
            this.tlvStatusControl.BackColor = System.Drawing.SystemColors.Window;
            this.tlvStatusControl.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.tlvStatusControl.DefaultToolTipProvider = null;
            this.tlvStatusControl.DisableDefaultAppKeyBehaviour = false;
            this.tlvStatusControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlvStatusControl.DragDropMarkColor = System.Drawing.Color.Black;
            this.tlvStatusControl.FullRowSelect = true;
            this.tlvStatusControl.Indent = 0;
            this.tlvStatusControl.LineColor = System.Drawing.SystemColors.ControlDark;
            this.tlvStatusControl.Location = new System.Drawing.Point(372, 27);
            this.tlvStatusControl.Margin = new System.Windows.Forms.Padding(0);
            this.tlvStatusControl.Model = null;
            this.tlvStatusControl.Name = "tlvStatusControl";
            this.tlvStatusControl.SelectedNode = null;
            this.tlvStatusControl.SelectionMode = Melrovex.TLV.Tree.TreeSelectionMode.Multi;
            this.tlvStatusControl.ShowHorizontalScrollbar = false;
            this.tlvStatusControl.ShowLines = false;
            this.tlvStatusControl.ShowNodeToolTips = true;
            this.tlvStatusControl.ShowPlusMinus = false;
            this.tlvStatusControl.ShowVerticalScrollbar = false;
            this.tlvStatusControl.Size = new System.Drawing.Size(40, 399);
            this.tlvStatusControl.TabIndex = 9;
            this.tlvStatusControl.Text = "tlvStatus";
            this.tlvStatusControl.TreeViewMarginTop = 2;
            this.tlvStatusControl.SelectionChanged += new System.EventHandler(this.OnTreeSelectionChanged);
            this.tlvStatusControl.Collapsed += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeCollapsed);
            this.tlvStatusControl.Expanded += new System.EventHandler<Melrovex.TLV.Tree.TreeViewAdvEventArgs>(this.OnNodeExpanded);
            this.tlvStatusControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            // 
            // mButtonsPanel
            // 
            this.mButtonsPanel.BackColor = System.Drawing.SystemColors.Control;
            this.tableLayoutPanel1.SetColumnSpan(this.mButtonsPanel, 5);
            this.mButtonsPanel.Controls.Add(this.mCloseButton);
            this.mButtonsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mButtonsPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mButtonsPanel.Location = new System.Drawing.Point(0, 433);
            this.mButtonsPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mButtonsPanel.Name = "mButtonsPanel";
            this.mButtonsPanel.Size = new System.Drawing.Size(784, 29);
            this.mButtonsPanel.TabIndex = 10;
            // 
            // mCloseButton
            // 
            this.mCloseButton.Location = new System.Drawing.Point(706, 3);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new System.Drawing.Size(75, 23);
            this.mCloseButton.TabIndex = 6;
            this.mCloseButton.Text = "Close";
            this.mCloseButton.UseVisualStyleBackColor = true;
            this.mCloseButton.Click += new System.EventHandler(this.OnCloseClick);
            // 
            // SystemSynchronizationDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.mToolStrip);
            this.Controls.Add(this.mTitlePanel);
            this.Icon = Properties.Resources.studioIcon;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(800, 600);
            this.Name = "SystemSynchronizationDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "SystemSynchronizationDialog";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OnSystemSynchronizationDialogFormClosing);
            this.Load += new System.EventHandler(this.OnSystemSynchronizationDialogLoad);
            this.mToolStrip.ResumeLayout(false);
            this.mToolStrip.PerformLayout();
            this.mTitlePanel.ResumeLayout(false);
            this.mTitlePanel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.mButtonsPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
