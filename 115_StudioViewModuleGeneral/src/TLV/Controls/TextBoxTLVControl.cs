/*
 * Draws a tree node's label in a font and color read by reflection from the node's Tag, and lets
 * the user rename the node through an inline textbox. FontProperty, ColorProperty and NameProperty
 * hold the names of the Tag's properties to read. When a name is unset, the property is missing or
 * unreadable, or reading it throws, the defaults apply: the system default font, black, or an
 * empty string. Renaming runs in this order: CanEdit checks the TLVElement, CreateEditor records
 * the edited node and builds a textbox sized to its text, the box grows as text is typed, and
 * leaving it raises NodeRenamed with the typed text.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Melrovex.TLV.Helpers;
using System.ComponentModel;

namespace Studio.View.Module.General.TLV.Controls
{
    /// <summary>
    /// Carries the text left in the rename textbox together with the node that was being edited.
    /// </summary>
    public class NodeRenamedEventArgs : EventArgs
    {
        private string _newName;

        private TreeNodeAdv _editedNode;

        public String NewName
        {
            get { return _newName; }
        }

        public TreeNodeAdv EditedNode
        {
            get { return _editedNode; }
        }

        public NodeRenamedEventArgs(String name, TreeNodeAdv node)
        {
            _newName = name;
            _editedNode = node;
        }
    }

    public class TextBoxTLVControl : NodeTextBox
    {
        #region Properties

        private String _fontProperty = String.Empty;
        [DefaultValue("")]
        public String FontProperty
        {
            get { return _fontProperty; }
            set { 
                if (_fontProperty == null)
                    _fontProperty = String.Empty;
                _fontProperty = value;
            }
        }

        private String _colorProperty = String.Empty;
        [DefaultValue("")]
        public String ColorProperty
        {
            get { return _colorProperty; }
            set {
                if (_colorProperty == null)
                    _colorProperty = String.Empty;
                _colorProperty = value;
            }
        }

        private String _nameProperty = String.Empty;
        [DefaultValue("")]
        public String NameProperty;
        #endregion
        #region Fields
        StringFormat _format;
        private Pen _focusPen;
        private TreeNodeAdv editedNode;
        private Graphics _tempGraphics = Graphics.FromImage(new Bitmap(1, 1));
        #endregion
        public TextBoxTLVControl()
        {
            _focusPen = new Pen(Color.Black);
            _focusPen.DashStyle = DashStyle.Dot;

            _format = new StringFormat(StringFormat.GenericTypographic);
            _format.LineAlignment = StringAlignment.Near;
        }

        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            // While this control is editing the current node, the textbox covers the label, so no
            // label is drawn under it.
            if (context.CurrentEditorOwner == this && node == Parent.CurrentNode)
                return;

            context.Font = GetFont(node);
            Rectangle bounds = GetBounds(node, context);
            Brush fontBrush = new SolidBrush(GetColor(node));

            String name = GetLabel(node);
            Size textSize = GetLabelSize(node, context, name);
            // The highlight rectangle is only as wide as the measured text, while its height
            // follows the cell bounds.
            Rectangle textRect = new Rectangle(bounds.X, bounds.Y, textSize.Width, bounds.Height);

            if (context.DrawSelection == DrawSelectionMode.Active)
            {
                fontBrush = SystemBrushes.HighlightText;
                context.Graphics.FillRectangle(SystemBrushes.Highlight, textRect);
            }
            else if (context.DrawSelection == DrawSelectionMode.Inactive)
                context.Graphics.FillRectangle(SystemBrushes.InactiveBorder, textRect);
            else if (context.DrawSelection == DrawSelectionMode.FullRowSelect)
                fontBrush = SystemBrushes.HighlightText;

            // Checked after the selection cases, so a disabled control always draws gray text,
            // even on a selected row.
            if (!context.Enabled)
                fontBrush = SystemBrushes.GrayText;

            if (context.DrawFocus)
            {
                // DrawRectangle draws one pixel past the width and height, so shrinking by one
                // keeps the focus frame inside textRect; the dotted black pen over solid gray
                // gives alternating gray and black dots.
                textRect.Width--;
                textRect.Height--;
                context.Graphics.DrawRectangle(Pens.Gray, textRect);
                context.Graphics.DrawRectangle(_focusPen, textRect);
            }

            // _format is reused by every draw, so alignment and trimming are set again each time
            // from the current settings.
            _format.Alignment = TextHelper.TranslateAligment(TextAlign);
            _format.Trimming = Trimming;

            context.Graphics.DrawString(name, context.Font, fontBrush, bounds, _format);
            
        }

        public override Size MeasureSize(TreeNodeAdv node, DrawContext context)
        {
           return GetLabelSize(node, context, GetFont(node), GetLabel(node));
        }

        /// <summary>
        /// Any exception from the getter or from the cast to Font returns the default font.
        /// </summary>
        public Font GetFont(TreeNodeAdv node)
        {
            PropertyInfo p = GetFontPropertyInfo(node);

            try
            {
                if (p != null && p.CanRead)
                {
                    return (Font)p.GetValue(node.Tag, null);
                }
                else
                    return SystemFonts.DefaultFont;
            }
            catch (Exception)
            {
                return SystemFonts.DefaultFont;
            }
        }

        /// <summary>
        /// Color is a struct, so a null or non-Color value makes the cast throw, and the catch
        /// returns black.
        /// </summary>
        public Color GetColor(TreeNodeAdv node)
        {
            PropertyInfo p = GetColorPropertyInfo(node);

            try
            {
                if (p != null && p.CanRead)
                {
                    return (Color)p.GetValue(node.Tag, null);
                }
                else
                    return Color.Black;
            }
            catch (Exception)
            {
                return Color.Black;
            }
        }

        public String GetName(TreeNodeAdv node)
        {
            PropertyInfo p = GetNamePropertyInfo(node);
            try
            {
                if (p != null && p.CanRead)
                {
                    return ((String)p.GetValue(node.Tag, null));
                }
                else
                    return String.Empty;
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        public event EventHandler<NodeRenamedEventArgs> NodeRenamed;


        #region Editing

        /// <summary>
        /// Size.Ceiling rounds fractional measurements up, for example 37.2 x 13.8 becomes 38 x 14;
        /// an empty measurement falls back to 10 pixels wide by the Font property's height.
        /// </summary>
        protected Size GetLabelSize(TreeNodeAdv node, DrawContext context, Font font, String label)
        {
            CheckThread();
            Size s = Size.Empty;
           
            s = Size.Ceiling(context.Graphics.MeasureString(label, font)); ;

            if (!s.IsEmpty)
                return s;
            else
                return new Size(10, Font.Height);
        }

        /// <summary>
        /// Left empty so nothing is written back to the node here; handlers of NodeRenamed apply
        /// the new name instead.
        /// </summary>
        protected override void DoApplyChanges(TreeNodeAdv node, Control editor)
        {}

        protected override Control CreateEditor(TreeNodeAdv node)
        {
            // Before the editor opens, the label is set to the value read through NameProperty,
            // which is also the textbox's starting text.
            SetLabel(node, GetName(node));
            editedNode = node;

            TextBox textBox = CreateTextBox();
            textBox.BorderStyle = BorderStyle.FixedSingle;
            textBox.Text = GetName(node);
            textBox.Size = GetRequiredTextBoxSize(textBox.Text, GetFont(node)); ;
            textBox.Leave += new EventHandler(textBox_Leave);
            textBox.TextChanged += new EventHandler(textBox_TextChanged);
            textBox.TextAlign = HorizontalAlignment.Left;

            return textBox;
        }

        protected override Size CalculateEditorSize(EditorContext context)
        {
            // With columns the editor fills the cell; otherwise it is as wide as the element's
            // Name plus one font height, at least 10. For example, text 60 pixels wide with a
            // 13-pixel font gives 73.
            if (Parent.UseColumns)
                return context.Bounds.Size;
            else
            {
                Size s = GetRequiredTextBoxSize(((TLVElement)editedNode.Tag).Name, context.DrawContext.Font);
                return new Size(Math.Max(s.Width + Font.Height, 10), s.Height);
            }
        }

        /// <summary>
        /// Returns true only for a node whose Tag is a TLVElement whose Data allows renaming; a
        /// null node, a null Tag or any other Tag type gives false.
        /// </summary>
        protected override bool CanEdit(TreeNodeAdv node)
        {
            if (node != null && node.Tag != null)
            {
                TLVElement element = node.Tag as TLVElement;
                if (element != null)
                    return element.Data.CanEditName;
            }
            return false;
        }

        private Size GetRequiredTextBoxSize(String label, Font font)
        {
            // TextRenderer measures text the way GDI draws it, which is how a TextBox paints its
            // text.
            Size s = TextRenderer.MeasureText(label, font);

            if (!s.IsEmpty)
                return s;
            else
                return new Size(10, Font.Height);
        }

        private void textBox_TextChanged(object sender, EventArgs e)
        {
            TextBox textBox = (TextBox)sender;
            // Measuring the text with an extra "0" keeps the box about one character wider than
            // its contents, leaving room for the next character typed.
            textBox.Size = GetRequiredTextBoxSize(textBox.Text + "0", GetFont(editedNode));
            textBox.Modified = true;
            textBox.Refresh();
        }

        private void textBox_Leave(object sender, EventArgs e)
        {
            // The rename is reported when focus leaves the box, even if the text was not changed.
            String newName = ((TextBox)sender).Text;
            onNodeRename(newName, editedNode);
        }

        private void onNodeRename(String name, TreeNodeAdv node)
        {
            // The event is raised only when there are subscribers.
            if (NodeRenamed != null)
                NodeRenamed(this, new NodeRenamedEventArgs(name, node));
        }

        // Use reflection in node properties to get property informations.
        #region Reflection

        private PropertyInfo GetNamePropertyInfo(TreeNodeAdv node)
        {
            // GetProperty looks the name up on the Tag's runtime type; if no such property exists
            // it returns null, and callers then use their default value.
            if (node.Tag != null && !String.IsNullOrEmpty(NameProperty))
                return node.Tag.GetType().GetProperty(NameProperty);
            else
                return null;
        }

        private PropertyInfo GetFontPropertyInfo(TreeNodeAdv node)
        {
            if (node.Tag != null && !String.IsNullOrEmpty(FontProperty))
                return node.Tag.GetType().GetProperty(FontProperty);
            else
                return null;
        }

        private PropertyInfo GetColorPropertyInfo(TreeNodeAdv node)
        {
            if ((node.Tag != null) && !String.IsNullOrEmpty(ColorProperty))
                return node.Tag.GetType().GetProperty(ColorProperty);
            else
                return null;
        }

        #endregion
        #endregion
    }
}
