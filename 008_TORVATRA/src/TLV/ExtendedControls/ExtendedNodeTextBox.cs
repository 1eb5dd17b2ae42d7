/*
 * Provides a tree text cell that paints each node's label in a colour derived from the node's
 * bound object and also supplies that node's tooltip. Configurable property names are resolved by
 * reflection on node.Tag: StatePropertyName must give a bool installed flag, StatusPropertyName a
 * DataModelStateEnum, and CannotInstalledMessageName a string used only for Incompatible tooltips.
 * Draw combines the selection mode, the flag and the status into a ControlHelper brush. A missing,
 * unreadable or failing property read becomes false, the enum's zero value or an empty string
 * rather than an exception.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;

namespace TORVATRA.TLV.ExtendedControls
{
    public class ExtendedNodeTextBox : NodeTextBox, IToolTipProvider
    {
        #region Global Variables

        /// <summary>
        /// Reused by every Draw call; alignment and trimming are reset from the control's settings
        /// each time before drawing.
        /// </summary>
        private StringFormat format;
        private Pen focusPen;

        private String _statePropertyName = string.Empty;
        private String _statusPropertyName = string.Empty;
        private String _cannotInstalledMessageName = string.Empty;
        #endregion

        #region Constructors

        public ExtendedNodeTextBox()
        {
            this.focusPen = new Pen(Color.Black);
            this.focusPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;

            // NoWrap keeps the label on one line, and LineAlignment Center centres it vertically
            // within the row bounds.
            this.format = new StringFormat(StringFormatFlags.FitBlackBox | StringFormatFlags.NoWrap | StringFormatFlags.NoClip);
            this.format.LineAlignment = StringAlignment.Center;

            // Registers this instance as its own tooltip source, so the tree asks GetToolTip below
            // for hover text.
            this.ToolTipProvider = (Melrovex.TLV.Tree.IToolTipProvider)this;
        }
        #endregion

        #region NodeTextBox Overrides
        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            // The node this control is currently editing is painted by its editor, so nothing is
            // drawn underneath it.
            if (context.CurrentEditorOwner == this && node == this.Parent.CurrentNode)
            {
                return;
            }

            Rectangle bounds = context.Bounds;
            Brush backgroundBrush = SystemBrushes.ControlText;

            bool state = this.GetStateValue(node);
            string label = this.GetLabel(node);
            Size labelSize = this.GetLabelSize(node, context);
            // Highlight and focus rectangles span only the measured label width, not the whole
            // cell; the text itself is drawn in the full bounds.
            Rectangle backgroundBounds = new Rectangle(bounds.X, bounds.Y, labelSize.Width, bounds.Height);

            if (context.DrawSelection == DrawSelectionMode.Active)
            {
                backgroundBrush = SystemBrushes.HighlightText;
                context.Graphics.FillRectangle(SystemBrushes.Highlight, backgroundBounds);
            }
            else if (context.DrawSelection == DrawSelectionMode.Inactive)
            {
                // In an unfocused selection the text keeps the active or inactive colour but
                // ignores the data model status.
                backgroundBrush = ControlHelper.GetTextBrush(state);
                context.Graphics.FillRectangle(SystemBrushes.InactiveBorder, backgroundBounds);
            }
            else if (context.DrawSelection == DrawSelectionMode.FullRowSelect)
            {
                // Full-row selection fills no background here; only the text changes to the
                // highlight text colour.
                backgroundBrush = SystemBrushes.HighlightText;
            }
            else
            {
                // For unselected rows, inactive nodes are grayed and active ones take their status
                // colour; for example, an active node with status OutOfDate is drawn orange.
                if (!state)
                {
                    backgroundBrush = ControlHelper.GetTextBrush(state);
                }
                else
                {
                    backgroundBrush = ControlHelper.GetTextBrushFromDataModelState(this.GetStatusValue(node));
                }
            }

            if (!context.Enabled)
            {
                backgroundBrush = SystemBrushes.GrayText;
            }

            if (context.DrawFocus)
            {
                // DrawRectangle covers Width+1 by Height+1 pixels, so shrinking by one keeps the
                // outline inside the label area. Drawing the dotted black pen over the solid gray
                // line gives an alternating gray and black focus border.
                backgroundBounds.Width--;
                backgroundBounds.Height--;
                context.Graphics.DrawRectangle(Pens.Gray, backgroundBounds);
                context.Graphics.DrawRectangle(this.focusPen, backgroundBounds);
            }

            this.format.Alignment = Melrovex.TLV.Helpers.TextHelper.TranslateAligment(TextAlign);
            this.format.Trimming = Trimming;

            context.Graphics.DrawString(label, context.Font, backgroundBrush, bounds, this.format);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Name of a bool property on node.Tag that GetStateValue reads; when it is empty, every
        /// node counts as inactive.
        /// </summary>
        [DefaultValue("")]
        public String StatePropertyName
        {
            get { return this._statePropertyName; }
            set 
            {
                if (this._statePropertyName == null)
                {
                    this._statePropertyName = String.Empty;
                }
                this._statePropertyName = value; 
            }
        }

        /// <summary>
        /// Resolved per node from the Tag's runtime type, so different bound types can each supply
        /// a property with this name; a type without it yields null.
        /// </summary>
        private PropertyInfo GetStatePropertyInfo(TreeNodeAdv node)
        {
            if (node.Tag != null && !String.IsNullOrEmpty(this.StatePropertyName))
            {
                return node.Tag.GetType().GetProperty(this.StatePropertyName);
            }

            return null;
        }

        /// <summary>
        /// Gets the state value, if the corresponding datamodel is installed or not
        /// </summary>
        public bool GetStateValue(TreeNodeAdv node)
        {
            PropertyInfo property = this.GetStatePropertyInfo(node);

            // A property that is not a bool, or whose getter throws, fails the cast or the call
            // and is reported as false.
            try
            {
                if (property != null && property.CanRead)
                {
                    return (bool)property.GetValue(node.Tag, null);
                }
                else
                {
                    return false;
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Name of a DataModelStateEnum property on node.Tag. When it is empty or cannot be
        /// resolved, GetStatusValue returns the enum's zero value and GetToolTip returns an empty
        /// string.
        /// </summary>
        [DefaultValue("")]
        public String StatusPropertyName
        {
            get { return this._statusPropertyName; }
            set { this._statusPropertyName = value; }
        }

        [DefaultValue("")]
        public String CannotInstalledMessageName
        {
            get { return this._cannotInstalledMessageName; }
            set { this._cannotInstalledMessageName = value; }
        }

        private PropertyInfo GetStatusPropertyInfo(TreeNodeAdv node)
        {
            if (node.Tag != null && !String.IsNullOrEmpty(this.StatusPropertyName))
            {
                return node.Tag.GetType().GetProperty(this.StatusPropertyName);
            }

            return null;
        }

        private PropertyInfo GetMessagePropertyInfo(TreeNodeAdv node)
        {
            if (node.Tag != null && !String.IsNullOrEmpty(this.CannotInstalledMessageName))
            {
                return node.Tag.GetType().GetProperty(this.CannotInstalledMessageName);
            }

            return null;
        }

        /// <summary>
        /// Gets the status value of the corresponding datamodel
        /// </summary>
        public DataModelStateEnum GetStatusValue(TreeNodeAdv node)
        {
            PropertyInfo property = this.GetStatusPropertyInfo(node);

            try
            {
                if (property != null && property.CanRead)
                {
                    return (DataModelStateEnum)property.GetValue(node.Tag, null);
                }
                else
                {
                    return default(DataModelStateEnum);
                }
            }
            catch
            {
                return default(DataModelStateEnum);
            }
        }

        #endregion

        #region IToolTipInterface Services Members

        public String GetToolTip(TreeNodeAdv node, NodeControl nodeControl)
        {
            // Nodes that have children, such as categories, never get a tooltip.
            if (node.Children.Count > 0)
            {
                return String.Empty;
            }

            PropertyInfo property = this.GetStatusPropertyInfo(node);

            try
            {
                if (property != null && property.CanRead)
                {
                    DataModelStateEnum state = (DataModelStateEnum)property.GetValue(node.Tag, null);

                    // Incompatible has no fixed text in ControlHelper, so the node's own message
                    // property is passed to Commons.TryGetMessagesFromLanguageKey. If that
                    // property does not resolve, the resulting exception is caught below and the
                    // tooltip is empty.
                    if (state == DataModelStateEnum.Incompatible)
                    {
                        String message = this.GetMessagePropertyInfo(node).GetValue(node.Tag, null) as string;
                        return Commons.TryGetMessagesFromLanguageKey(message); 
                    }
                    else
                    {
                        return ControlHelper.GetToolTipTextFromDataModelState(state);
                    }
                }
                else
                {
                    return String.Empty;
                }
            }
            catch
            {
                return String.Empty;
            }            
        }
        #endregion 
    }
}
