using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.TLV.Helpers;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// Draws the bound value as text; DrawText handlers and OnDrawText overrides may change its
    /// font and colour per node.
    /// </summary>
    public abstract class BaseTextControl : EditableControl
    {
        private Font mFont;

        public event EventHandler<DrawEventArgs> DrawText;

        public Font Font
        {
            get
            {
                if (mFont != null)
                {
                    return mFont;
                }

                return Parent != null ? Parent.Font : Control.DefaultFont;
            }
            set { mFont = value; }
        }

        public HorizontalAlignment TextAlign { get; set; }

        public StringTrimming Trimming { get; set; }

        public virtual string GetLabel(TreeNodeAdv node)
        {
            object value = GetValue(node);
            return value == null ? string.Empty : value.ToString();
        }

        public virtual void SetLabel(TreeNodeAdv node, string value)
        {
            SetValue(node, value);
        }

        protected Size GetLabelSize(TreeNodeAdv node, DrawContext context)
        {
            return GetLabelSize(node, context, GetLabel(node));
        }

        protected Size GetLabelSize(TreeNodeAdv node, DrawContext context, string label)
        {
            Font font = context.Font ?? Font;
            Size size = Size.Ceiling(context.Graphics.MeasureString(label, font));
            if (string.IsNullOrEmpty(label) || size.IsEmpty)
            {
                return new Size(10, font.Height);
            }

            return size;
        }

        public override Size MeasureSize(TreeNodeAdv node, DrawContext context)
        {
            return GetLabelSize(node, context);
        }

        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            if (context.CurrentEditorOwner == this && Parent != null && node == Parent.CurrentNode)
            {
                return;
            }

            string label = GetLabel(node);
            DrawEventArgs args = new DrawEventArgs(node, label);
            args.Font = context.Font ?? Font;
            args.TextColor = context.Enabled ? SystemColors.ControlText : SystemColors.GrayText;
            if (context.DrawSelection == DrawSelectionMode.Active || context.DrawSelection == DrawSelectionMode.FullRowSelect)
            {
                args.TextColor = SystemColors.HighlightText;
            }

            OnDrawText(args);

            Rectangle bounds = GetBounds(node, context);
            Size textSize = Size.Ceiling(context.Graphics.MeasureString(args.Text, args.Font));
            Rectangle textRect = new Rectangle(bounds.X, bounds.Y, Math.Min(textSize.Width, bounds.Width), bounds.Height);
            if (context.DrawSelection == DrawSelectionMode.Active)
            {
                context.Graphics.FillRectangle(SystemBrushes.Highlight, textRect);
            }
            else if (context.DrawSelection == DrawSelectionMode.Inactive)
            {
                context.Graphics.FillRectangle(SystemBrushes.InactiveBorder, textRect);
            }

            if (context.DrawFocus)
            {
                ControlPaint.DrawFocusRectangle(context.Graphics, textRect);
            }

            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            using (Brush brush = new SolidBrush(args.TextColor))
            {
                format.LineAlignment = StringAlignment.Center;
                format.Alignment = TextHelper.TranslateAligment(TextAlign);
                format.Trimming = Trimming;
                context.Graphics.DrawString(args.Text, args.Font, brush, bounds, format);
            }
        }

        protected virtual void OnDrawText(DrawEventArgs args)
        {
            if (DrawText != null)
            {
                DrawText(this, args);
            }
        }
    }
}
