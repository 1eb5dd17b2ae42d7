using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace gWatermarkTextBox
{
    public partial class WatermarkTextbox : TextBox
    {
        #region "Defaults"

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Description("The watermark text to display when there is nothing in the Text property.")]
        public string Watermark
        {
            get
            {
                return this.m_Watermark_text;
            }
            set
            {
                // Trimmed, so a watermark made only of spaces becomes empty and is never shown. A
                // null value throws here.
                this.m_Watermark_text = value.Trim();

                // This needs to be checked because we may be setting the Text
                // property as we add a watermark, DO NOT REMOVE THIS CHECK!
                this.Find_and_remove_watermark();

                // Add the watermark
                this.Show_watermark();

                // force painting
                this.Invalidate();
            }
        }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Appearance"), Description("The forecolor of the watermark text.")]
        public Color WatermarkColor
        {
            get
            {
                return this.m_Watermark_forecolor;
            }

            set
            {
                this.m_Watermark_forecolor = value;
            }
        }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Appearance"), Description("The font style of the watermark text.")]
        public FontStyle WatermarkStyle
        {
            get
            {
                return this.m_Watermark_style;
            }

            set
            {
                this.m_Watermark_style = value;

                // Redraw watermark
                if (this.Find_and_remove_watermark())
                {
                    // Only re-shown when one was already visible, so changing the style never
                    // makes a watermark appear on its own.
                    this.Show_watermark();
                }
            }
        }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Behavior"), Description("Automatically clear the watermark when the control receives focus.")]
        public bool ClearWatermarkOnFocus
        {
            get
            {
                return this.m_Clear_watermark_on_focus;
            }
            set
            {
                this.m_Clear_watermark_on_focus = value;
            }
        }
        #endregion

        #region "Events"
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            // The first show waits for the handle to exist, so the label can use the final Font
            // and Size.
            this.Show_watermark();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            // Restores the hint on leaving; Show_watermark itself skips non-empty text and an
            // existing label.
            this.Show_watermark();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            // If the user wants to clear the watermark, remove it now
            if (this.m_Clear_watermark_on_focus)
            {
                this.Find_and_remove_watermark();
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            // The Text value can change when setting value after pasting etc...
            if (this.Text.Length > 0)
            {
                this.Find_and_remove_watermark();
            }
            else
            {
                // With clear-on-focus set, an emptied box keeps no hint until focus is lost, so it
                // never covers the box while typing.
                if (!this.m_Clear_watermark_on_focus)
                {
                    this.Show_watermark();
                }
            }
        }

        private void Watermark_click(object sender, EventArgs e)
        {
            // If the variable is set to remove a watermark once focus is gained, remove it now
            if (this.m_Clear_watermark_on_focus)
            {
                Label clickedLabel = (Label)sender;
                // The label is removed before Focus raises OnGotFocus; that finds no child left,
                // so nothing is removed twice.
                this.Remove_watermark(ref clickedLabel);

                // Give underlying textbox focus
                this.Focus();
            }
            else
            {
                // The label stays when focus does not clear it; it goes only once OnTextChanged
                // sees text.
                this.Focus();
            }
        }
        #endregion

        #region "Private Methods"
        /// <summary>
        /// The watermark is a child Label; any child control counts as the watermark, so the
        /// control holds at most one, and only when Watermark is non-empty and Text is empty.
        /// </summary>
        private void Show_watermark()
        {
            // First check if we already have a watermark
            if (this.Controls.Count <= 0)
            {
                // Check whether watermark is defined, and whether this textbox is empty / contains nothing
                if (!string.IsNullOrEmpty(this.m_Watermark_text) && this.Text.Length == 0)
                {
                    // Label - Used to create our watermark
                    Label Watermark_label = new Label();

                    // Match watermark font to textbox font
                    Watermark_label.Font = new Font(this.Font, this.m_Watermark_style);

                    // Set the text on the label to the watermark text
                    Watermark_label.Text = this.m_Watermark_text;

                    // Paint the label as per user set property
                    Watermark_label.ForeColor = this.m_Watermark_forecolor;

                    // The label takes the textbox size first, so the Width arithmetic below starts
                    // from it; AutoSize then lets long hint text extend past the box.
                    Watermark_label.Size = this.Size;

                    // The label is AutoSize so that watermark text longer than the textbox is displayed fully
                    Watermark_label.AutoSize = true;

                    // Shrink the label width by the indentation
                    Watermark_label.Left = 2;  // small indentation
                    // Example: a 100 pixel wide textbox gives a label 98 pixels wide, starting 2
                    // pixels in.
                    Watermark_label.Width = Watermark_label.Width - Watermark_label.Left;

                    // Add a mouse click event - when clicked, select this underlying textbox
                    Watermark_label.Click += Watermark_click;

                    // Add label to the textbox controls
                    this.Controls.Add(Watermark_label);
                }
            }
        }

        private void Remove_watermark(ref Label Watermark)
        {
            // Remove mouse event handler for the watermark label
            Watermark.Click -= Watermark_click;

            // Remove from textbox control list
            this.Controls.Remove(Watermark);
        }

        /// <summary>
        /// Assumes Controls[0] is the watermark Label; any other child control added to the textbox
        /// would fail this cast. Returns true when something was removed, so callers can tell
        /// whether to re-show it.
        /// </summary>
        private bool Find_and_remove_watermark()
        {
            // If this control has a watermark as its child control, remove it
            if (this.Controls.Count > 0)
            {
                Label Watermark = (Label)this.Controls[0];
                this.Remove_watermark(ref Watermark);
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
    }
}
