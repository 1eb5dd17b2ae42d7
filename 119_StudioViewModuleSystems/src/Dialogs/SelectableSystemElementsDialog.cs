/*
 * A base dialog that shows a tree of system elements, where each node has a checkbox, an icon and
 * a read-only label, bound to a SelectableTLVModel. The constructor builds the node controls and
 * attaches the model. OnLoad checks the root, expands the tree and resets the model's node
 * selector. Every checkbox change re-derives whether the action button is enabled from the root's
 * check state. Derived dialogs supply the action by overriding ActionMethod and set button and
 * window captions through the protected setters. The flat-import checkbox recomputes node activity
 * with or without the model's level restriction.
 */
namespace Studio.View.Module.Systems.Dialogs
{
    using Melrovex.TLV.Tree;
    using Melrovex.TLV.Tree.NodeControls;
    using Melrovex.Globalization;
    using Studio.Data.Model;
    using Studio.View.Controls;
    using Studio.View.Library;
    using Studio.View.Module.General.TLV;
    using Studio.View.Module.General.TLV.Controls;
    using Studio.View.Module.Systems;
    using Studio.View.Module.Systems.Dialogs;
    using Studio.View.Module.Systems.Properties;
    using Studio.View.Module.Systems.TLV;
    using System;
    using System.Windows.Forms;

    public abstract partial class SelectableSystemElementsDialog : Form
    {
        // Fields
        protected SelectableTLVModel TLVModel;

        // Methods
        public SelectableSystemElementsDialog(SelectableTLVModel model)
        {
            // Designer initialization must run first, because the panel, tree view, column and
            // labels configured below are created there.
            this.InitializeComponent();
            this.ChangeLanguage();
            this.mTitlePanel.Renderer = new BlackToolStripRenderer(0, 0);
            this.TreeListView.TreeViewMarginTop = 2;
            // The checkbox binds to each node's IsSelected and reads IsActive as its activity
            // property; its state changes are routed to SelectionChanged.
            CheckBoxTLVControl control = new CheckBoxTLVControl();
            control.ParentColumn = this.mNameColumn;
            control.EditEnabled = true;
            control.ActivityProperty = "IsActive";
            control.DataPropertyName = "IsSelected";
            control.ThreeState = false;
            control.CheckStateChanged += new EventHandler<TreePathEventArgs>(this.SelectionChanged);
            this.TreeListView.NodeControls.Add(control);
            IconTLVControl control2 = new IconTLVControl();
            control2.ParentColumn = this.mNameColumn;
            this.TreeListView.NodeControls.Add(control2);
            TextBoxTLVControl control3 = new TextBoxTLVControl();
            control3.ParentColumn = this.mNameColumn;
            control3.EditEnabled = false;
            control3.ColorProperty = "ForeColor";
            control3.FontProperty = "NodeFont";
            control3.DataPropertyName = "Text";
            control3.NameProperty = "Name";
            control3.EditEnabled = false;
            control3.LeftMargin = 3;
            control3.EditOnDlbClick = false;
            this.TreeListView.NodeControls.Add(control3);
            // The model is kept in TLVModel as well as set on the view, so the handlers can reach
            // Root and nodeSelector directly.
            this.TreeListView.Model = model;
            this.TLVModel = model;
        }

        private void ChangeLanguage()
        {
            this.mLabelCategory.Text = LanguageResources.GetString("SystemElementSelection");
            this.mCloseButton.Text = LanguageResources.GetString("Cancel");
        }

        /// <summary>
        /// Empty by default, so the action button does nothing unless a derived dialog overrides
        /// this.
        /// </summary>
        protected virtual void ActionMethod()
        {
        }

        private void flatImportCb_CheckedChanged(object sender, EventArgs e)
        {
            // Only acts when a level selection exists and differs from the enum's default;
            // otherwise toggling flat import changes nothing.
            if (this.TLVModel.LevelSelection.HasValue && (this.TLVModel.LevelSelection.Value != default(SystemStructureLevelEnum)))
            {
				SystemStructureLevelEnum? nullable;

				// When flat import is checked, null is passed so activity is reset without a level
				// restriction; when it is unchecked, the stored level is passed back in.
				if (this.flatImportCb.Checked)
				{
					nullable = null;
				}
				else
				{
					nullable = this.TLVModel.LevelSelection;
				}

				this.TLVModel.ResetElementsActivity(nullable, this.TLVModel.Root);
                // After the reset, the model is refreshed from the root's data and the tree is
                // expanded so every node with recomputed activity is visible.
                this.TLVModel.Refresh(this.TLVModel.Root.Data.Data, false);
                this.TreeListView.ExpandAll();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The root is checked on every load, so the enablement test on the next line always
            // starts the action button enabled.
            this.TLVModel.Root.IsSelected = CheckState.Checked;
            this.mActionButton.Enabled = this.TLVModel.Root.IsSelected != CheckState.Unchecked;
            if (this.mTreeListView != null)
            {
                this.mTreeListView.ExpandAll();
            }
            // The node selector is optional; when it is present, it is marked loaded and its depth
            // is reset.
            if (this.TLVModel.nodeSelector != null)
            {
                this.TLVModel.nodeSelector.ModelLoaded = true;
                this.TLVModel.nodeSelector.SelectionDepth = 0;
            }
            // The dialog is owned by GlassForm only while that form is visible.
            if (GlassForm.Instance.Visible)
            {
                this.Owner = GlassForm.Instance;
            }
        }

        private void mActionButton_Click(object sender, EventArgs e)
        {
            this.ActionMethod();
        }

        private void mCloseButton_Click(object sender, EventArgs e)
        {
            base.DialogResult = DialogResult.Cancel;
            base.Close();
        }

        private void SelectionChanged(object sender, TreePathEventArgs e)
        {
            this.TreeListView.FindNode(e.Path);
            // The action button is enabled when the root is Checked or Indeterminate, and disabled
            // only when it is Unchecked.
            this.mActionButton.Enabled = this.TLVModel.Root.IsSelected != CheckState.Unchecked;
            if (this.TLVModel.nodeSelector != null)
            {
                this.TLVModel.nodeSelector.SelectionDepth = 0;
                this.TLVModel.nodeSelector.ClearSelectionFlags = false;
            }
        }

        protected void SetActionButtonText(string text)
        {
            this.mActionButton.Text = text;
        }

        protected void SetWindowTitleText(string text)
        {
            base.Text = text;
        }
    }
}
