/*
 * Extends TreeListView to recognise models that implement IExtendedTreeModel. It re-raises their
 * SelectedElementChanged events as its own SelectedModelElementChanged, with the view as sender.
 * It announces every model assignment through NewModelAttached.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using TORVATRA.TLV.Models;

namespace TORVATRA.TLV.ExtendedControls
{
    public class ExtendedTreeListView : TreeListView
    {
        /// <summary>
        /// Specify the model that the treeview should use.
        /// </summary>
        public new ITreeModel Model
        {
            get
            {
                return base.Model;
            }

            set
            {
                base.Model = value;
                // Only extended models have a selection event to relay; a plain ITreeModel is
                // attached without one.
                if (this.Model is IExtendedTreeModel)
                {
                    ((IExtendedTreeModel)this.Model).SelectedElementChanged += this.Model_SelectedElementChanged;
                }

                // Raised after base.Model is set, so NewModelAttached handlers already see the new
                // model.
                if (this.NewModelAttached != null)
                {
                    this.NewModelAttached(this, new EventArgs());
                }
            }
        }

        public event EventHandler<SelectionSizeChangedEventsArgs> SelectedModelElementChanged;
        public event EventHandler<EventArgs> NewModelAttached;

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            // When a key press leaves nothing selected, the node for the model's first top-level
            // element is selected, provided the model exposes a non-empty Tree.
            if (this.SelectedNode == null && this.Model is IExtendedTreeModel)
            {
                IExtendedTreeModel model = (IExtendedTreeModel)this.Model;
                if (!(model.Tree == null) && model.Tree.Count > 0)
                {
                    this.SelectedNode = this.FindNodeByTag(model.Tree[0]);
                }
            }
        }

        private void Model_SelectedElementChanged(object sender, SelectionSizeChangedEventsArgs e)
        {
            if (this.SelectedModelElementChanged != null)
            {
                this.SelectedModelElementChanged(this, e);
            }
        }
    }
}
