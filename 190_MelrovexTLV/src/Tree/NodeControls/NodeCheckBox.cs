using System;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// Check box bound to a bool or CheckState property; a click toggles it when EditEnabled.
    /// </summary>
    public class NodeCheckBox : BindableControl
    {
        private const int ImageSize = 13;

        public NodeCheckBox()
        {
        }

        public NodeCheckBox(string propertyName)
        {
            DataPropertyName = propertyName;
        }

        public bool ThreeState { get; set; }

        public event EventHandler<TreePathEventArgs> CheckStateChanged;

        protected CheckState GetCheckState(TreeNodeAdv node)
        {
            object value = GetValue(node);
            if (value is CheckState)
            {
                return (CheckState)value;
            }

            if (value is bool)
            {
                return (bool)value ? CheckState.Checked : CheckState.Unchecked;
            }

            return CheckState.Unchecked;
        }

        protected void SetCheckState(TreeNodeAdv node, CheckState state)
        {
            object value = GetValue(node);
            if (value is bool)
            {
                SetValue(node, state == CheckState.Checked);
            }
            else
            {
                SetValue(node, state);
            }

            if (CheckStateChanged != null)
            {
                CheckStateChanged(this, new TreePathEventArgs(Parent == null ? new TreePath() : Parent.GetPath(node)));
            }
        }

        public override Size MeasureSize(TreeNodeAdv node, DrawContext context)
        {
            return new Size(ImageSize, ImageSize);
        }

        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            Rectangle bounds = GetBounds(node, context);
            Rectangle box = new Rectangle(bounds.X, bounds.Y + (bounds.Height - ImageSize) / 2, ImageSize, ImageSize);
            CheckState state = GetCheckState(node);
            ButtonState buttonState = state == CheckState.Unchecked ? ButtonState.Normal : ButtonState.Checked;
            if (!context.Enabled || !EditEnabled)
            {
                buttonState |= ButtonState.Inactive;
            }

            if (state == CheckState.Indeterminate)
            {
                ControlPaint.DrawMixedCheckBox(context.Graphics, box, buttonState | ButtonState.Flat);
            }
            else
            {
                ControlPaint.DrawCheckBox(context.Graphics, box, buttonState | ButtonState.Flat);
            }
        }

        internal override bool OnMouseDown(TreeNodeAdv node, MouseEventArgs args)
        {
            if (!EditEnabled || args.Button != MouseButtons.Left)
            {
                return false;
            }

            Toggle(node);
            return true;
        }

        private void Toggle(TreeNodeAdv node)
        {
            CheckState state = GetCheckState(node);
            if (ThreeState)
            {
                state = state == CheckState.Unchecked ? CheckState.Checked
                    : (state == CheckState.Checked ? CheckState.Indeterminate : CheckState.Unchecked);
            }
            else
            {
                state = state == CheckState.Checked ? CheckState.Unchecked : CheckState.Checked;
            }

            SetCheckState(node, state);
            if (Parent != null)
            {
                Parent.Invalidate();
            }
        }
    }
}
