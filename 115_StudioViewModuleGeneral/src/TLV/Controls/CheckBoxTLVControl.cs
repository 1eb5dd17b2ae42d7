#region reference
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Drawing = System.Drawing;
using Studio.View.Module.General.Properties;
#endregion

namespace Studio.View.Module.General.TLV.Controls
{
    /// <summary>
    /// Area in charge to draw the checkbox item in the treelist in accordance of "Element Activity".
    /// </summary>
    public class CheckBoxTLVControl : NodeCheckBox
    {
        /// <summary>
        /// Fallback images used when visual styles are off.
        /// </summary>
        private Drawing.Bitmap mDisabledCheck;
        private Drawing.Bitmap mDisabledUncheck;
        private Drawing.Bitmap mDisabledUnknown;

        /// <summary>
        /// Gets/Sets the property name of the entity to activate.
        /// </summary>
        [System.ComponentModel.DefaultValue("")]
        public string ActivityProperty
        {
            get
            {
                return _activityProperty;
            }
            // The null check looks at the old value, so a null assigned here is stored as null;
            // the getter can then return null, which the IsNullOrEmpty checks treat as having no
            // activity property.
            set
            {
                if (_activityProperty == null)
                {
                    _activityProperty = string.Empty;
                }
    
                _activityProperty = value;
            }
        }
        private string _activityProperty = string.Empty;

        /// <summary>
        /// Constructs a new Checkbox TLV Control with default property name.
        /// </summary>
        public CheckBoxTLVControl()
        {
            mDisabledCheck = Resources.checkDisabled;
            mDisabledUncheck = Resources.uncheckDisabled;
            mDisabledUnknown = Resources.unknownDisabled;
        }

        /// <summary>
        /// Constructs a new Checkbox TLV Control with specified property name.
        /// </summary>
        /// <param name="propertyName">The entity property name to bind.</param>
        public CheckBoxTLVControl(string propertyName)
            : base(propertyName)
        {
            mDisabledCheck = Resources.checkDisabled;
            mDisabledUncheck = Resources.uncheckDisabled;
            mDisabledUnknown = Resources.unknownDisabled;
        }

        /// <summary>
        /// Draws the node
        /// </summary>
        /// <param name="node">Node to draw</param>
        /// <param name="context">Draw context</param>
        public override void Draw(TreeNodeAdv node, DrawContext context)
        {
            // The disabled look applies only when editing is enabled, an activity property is
            // named, and the node's entity reports itself as inactive. Otherwise normal drawing is
            // used.
            if (this.EditEnabled == true && string.IsNullOrEmpty(ActivityProperty) == false && IsActive(node) == false)
            {
                Drawing.Rectangle bounds = this.GetBounds(node, context);
                CheckState checkState = this.GetCheckState(node);

                VisualStyleRenderer renderer;

                if (Application.RenderWithVisualStyles)
                {
                    // Draw only with visual style
                    if (checkState == CheckState.Indeterminate)
                    {
                        renderer = new VisualStyleRenderer(VisualStyleElement.Button.CheckBox.MixedDisabled);
                    }
                    else if (checkState == CheckState.Checked)
                    {
                        renderer = new VisualStyleRenderer(VisualStyleElement.Button.CheckBox.CheckedDisabled);
                    }
                    else
                    {
                        renderer = new VisualStyleRenderer(VisualStyleElement.Button.CheckBox.UncheckedDisabled);
                    }

                    // The glyph is drawn at a fixed 13x13 size from the top-left of the bounds.
                    renderer.DrawBackground(context.Graphics, new Drawing.Rectangle(bounds.X, bounds.Y, 13, 13));
                }
                else
                {
                    // Draw without visual style
                    Drawing.Image image;

                    if (checkState == CheckState.Indeterminate)
                    {
                        image = mDisabledUnknown;
                    }
                    else if (checkState == CheckState.Checked)
                    {
                        image = mDisabledCheck;
                    }
                    else
                    {
                        image = mDisabledUncheck;
                    }

                    context.Graphics.DrawImage(image, bounds.Location);
                }
            }
            else
            {
                base.Draw(node, context);
            }
        }

        /// <summary>
        /// Gets if the entity is active for the activity.
        /// </summary>
        /// <param name="node">Node to draw</param>
        /// <returns>True if the entity is active, false otherwise.</returns>
        public bool IsActive(TreeNodeAdv node)
        {
            PropertyInfo info = this.GetActivityPropertyInfo(node);

            try
            {
                if (info != null && info.CanRead)
                {
                    return (bool)info.GetValue(node.Tag, null);
                }

                return true;
            }
            catch
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the Property info of the entity attribute with the Activity property name.
        /// </summary>
        /// <param name="node">Node to draw</param>
        /// <returns>The property info of the entity attribute with the Activity property name.</returns>
        private PropertyInfo GetActivityPropertyInfo(TreeNodeAdv node)
        {
            if (node.Tag != null && string.IsNullOrEmpty(ActivityProperty) == false)
            {
                return node.Tag.GetType().GetProperty(ActivityProperty);
            }

            return null;
        }
    }
}
