using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// A bindable control whose value can be changed in an editor opened over its cell.
    /// </summary>
    public abstract class EditableControl : BindableControl
    {
        /// <summary>
        /// Opens the editor on a double click instead of a click on the selected node.
        /// </summary>
        public bool EditOnDlbClick { get; set; }

        protected abstract Control CreateEditor(TreeNodeAdv node);

        protected abstract void DoApplyChanges(TreeNodeAdv node, Control editor);

        protected virtual bool CanEdit(TreeNodeAdv node)
        {
            return EditEnabled;
        }

        protected virtual Size CalculateEditorSize(EditorContext context)
        {
            if (Parent != null && Parent.UseColumns)
            {
                return context.Bounds.Size;
            }

            return new Size(System.Math.Max(context.Bounds.Width + 20, 60), context.Bounds.Height);
        }

        /// <summary>
        /// Opens the editor on the tree's current node.
        /// </summary>
        internal void BeginEdit()
        {
            if (Parent == null || Parent.CurrentNode == null || !EditEnabled || !CanEdit(Parent.CurrentNode))
            {
                return;
            }

            TreeNodeAdv node = Parent.CurrentNode;
            EditorContext context = Parent.CreateEditorContext(node, this);
            if (context == null)
            {
                return;
            }

            Control editor = CreateEditor(node);
            editor.Bounds = new Rectangle(context.Bounds.Location, CalculateEditorSize(context));
            Parent.DisplayEditor(editor, this, node);
        }

        internal void ApplyChanges(TreeNodeAdv node, Control editor)
        {
            DoApplyChanges(node, editor);
        }

        internal bool IsEditable(TreeNodeAdv node)
        {
            return EditEnabled && CanEdit(node);
        }
    }
}
