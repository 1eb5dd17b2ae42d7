/*
 * A search box control that paints its own background, border, grey prompt text and a search icon
 * button, and hosts a borderless TextBox that is shown only while editing or while it holds
 * non-blank text. Pointer tracking over the control, the button strip and the inner TextBox sets
 * three flags, and their OR decides the hover look. Focus entering or leaving the TextBox switches
 * edit mode. Clicking the icon strip or pressing Return calls Search, which raises
 * SearchButtonClicked with the trimmed text and adds that text to the TextBox's autocomplete list.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Studio.View.Library;

namespace Studio.View.Controls
{
    public class CCSearchBox : Control
    {
        /// <summary>
        /// The image painted in the button strip when the pointer is not over it; Initialize loads
        /// both images from the same resource.
        /// </summary>
        private Bitmap mButtonImage;

        private Bitmap mButtonImageSelected;

        /// <summary>
        /// Width in pixels of the right-hand strip reserved for the search button; the text, icon
        /// and hit-test rectangles are all derived from it, and Initialize sets it to 24.
        /// </summary>
        private Int32 mButtonAreaWidth;

        private String mPromptText;

        private Font mPromptTextFont;

        private Color mPromptTextColor;

        /// <summary>
        /// Gradient used to fill the button strip while the pointer is over it; Initialize builds
        /// both ends with ColorTransparent(0, ...).
        /// </summary>
        private ColorGradient mColor;

        /// <summary>
        /// Hover is split into three flags because moving the pointer onto the child TextBox raises
        /// MouseLeave on this control; the TextBox flag keeps the combined hover look in that case.
        /// </summary>
        private Boolean mMouseOverControl;

        private Boolean mMouseOverButton;

        private Boolean mMouseOverTextBox;

        /// <summary>
        /// True while the inner TextBox has focus, as set by its Enter and Leave handlers.
        /// </summary>
        private Boolean mEditMode;
     
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.TextBox textBox;

        /// <summary>
        /// Private backing event raised by OnSearch; the public event below only forwards
        /// subscriptions to it.
        /// </summary>
        private event EventHandler<SearchEventArgs> mSearchButtonClicked;

        public event EventHandler<SearchEventArgs> SearchButtonClicked
        {
            add
            {

                this.mSearchButtonClicked += value;
            }
            remove
            {
                this.mSearchButtonClicked -= value;
            }
        }

        /// <summary>
        /// Reads and writes the inner TextBox's text, so the Text stored on the base Control is not
        /// used.
        /// </summary>
        public override String Text
        {
            get { return this.textBox.Text; }
            set
            {
                this.textBox.Text = value;
                // Assigning EditMode to itself reruns its setter, which recomputes TextBox
                // visibility from the new text. For example, setting "abc" while not editing shows
                // the TextBox, and setting "  " hides it.
                this.EditMode = this.EditMode;
                this.Invalidate();
            }
        }


        /// <summary>
        /// The prompt is drawn only while the TextBox is empty; the setter repaints only when the
        /// value actually changes.
        /// </summary>
        [System.ComponentModel.Category("Apperance")]
        [System.ComponentModel.DefaultValue("Search")]
        [System.ComponentModel.Description("Prompt text associated with the control")              
        ]
        public String PromptText
        {
            get { return this.mPromptText; }
            set
            {
                if (this.mPromptText != value)
                {
                    this.mPromptText = value;
                    Invalidate();
                }
            }
        }


        [System.ComponentModel.Category("Apperance")]
        [System.ComponentModel.Description("Prompt text font")]
        public Font PromptTextFont
        {
            get { return this.mPromptTextFont; }
            set
            {
                // Assigning a different font disposes the one it replaces, and Dispose also
                // disposes the current font, so the control takes ownership of any font given to
                // it.
                if (this.mPromptTextFont == value)
                {
                    return;
                }

                if (this.mPromptTextFont != null)
                {
                    this.mPromptTextFont.Dispose();
                }

                this.mPromptTextFont = value;
            }
        }

        [System.ComponentModel.Category("Apperance")]
        [System.ComponentModel.Description("Prompt text color")]
        public Color PromptTextColor
        {
            get { return this.mPromptTextColor; }
            set
            {
                this.mPromptTextColor = value;
            }
        }

        /// <summary>
        /// Visibility is recomputed on every set, even when the value is unchanged: the TextBox
        /// stays visible if its trimmed text is non-empty or if editing is on.
        /// </summary>
        private Boolean EditMode
        {
            get { return this.mEditMode; }
            set
            {
                this.textBox.Visible = (this.textBox.Text.Trim().Length > 0 | value);

                if (this.mEditMode != value)
                {
                    this.mEditMode = value;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Captures the combined hover state before the change and repaints only if that state
        /// flips. Moving from the text area onto the button while mMouseOverControl is true leaves
        /// the combined state true, so OnMouseMove handles that repaint itself.
        /// </summary>
        private Boolean MouseOverButton
        {
            get { return this.mMouseOverButton; }
            set
            {
                Boolean OverControl = this.MouseOverControl;
                if (this.mMouseOverButton != value)
                {
                    this.mMouseOverButton = value;
                }

                if (this.MouseOverControl != OverControl)
                {
                    this.Invalidate();
                }
            }
        }

        private Boolean MouseOverTextBox
        {
            get { return this.mMouseOverTextBox; }
            set
            {
                Boolean OverControl = this.MouseOverControl;
                if (this.mMouseOverTextBox != value)
                {
                    this.mMouseOverTextBox = value;
                }

                if (this.MouseOverControl != OverControl)
                {
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Combined hover state: true if the pointer is over the control surface, the button strip
        /// or the TextBox; the setter uses the same snapshot-and-compare repaint rule.
        /// </summary>
        private Boolean MouseOverControl
        {
            get { return this.mMouseOverControl || this.mMouseOverButton || this.mMouseOverTextBox; }
            set
            {
                Boolean OverControl = this.MouseOverControl;

                if (this.mMouseOverControl != value)
                {
                    this.mMouseOverControl = value;
                }

                if (this.MouseOverControl != OverControl)
                {
                    this.Invalidate();
                }
            }
        }

        private Int32 ButtonWidth
        {
            get { return this.mButtonAreaWidth; }
            set { this.mButtonAreaWidth = value; }
        }

        public CCSearchBox()
            : base()
        {
            InitializeComponent();
            Initialize();
        }

        /// <summary>
        /// UserPaint together with AllPaintingInWmPaint and double buffering lets OnPaint draw the
        /// whole surface in one buffered pass; this works together with the empty
        /// OnPaintBackground.
        /// </summary>
        private void Initialize()
        {
            SetStyle(ControlStyles.UserPaint | 
                    ControlStyles.SupportsTransparentBackColor |
                    ControlStyles.AllPaintingInWmPaint |
                    ControlStyles.OptimizedDoubleBuffer, true); 

            this.mButtonImageSelected = Properties.Resources.Search;
            this.mButtonImageSelected.MakeTransparent();
            this.mButtonImage = Properties.Resources.Search;
            this.mButtonImage.MakeTransparent();

            this.ButtonWidth = 24;
           
            this.mColor = new ColorGradient(new ColorTransparent(0, SystemColors.Control),
                                            new ColorTransparent(0, SystemColors.Window));

            this.PromptText = "Search";
            this.BackColor = Color.Transparent;
            this.PromptTextColor = Color.LightGray;
            // This goes through the PromptTextFont setter, and because the field is still null at
            // this point, nothing is disposed.
            this.PromptTextFont = new Font("Tahoma", 8F, FontStyle.Regular);

            return;
        }

        /// <summary>
        /// Handlers run before the text is added to autocomplete. Copying the delegate to a local
        /// means an unsubscribe between the null check and the call cannot leave a null to invoke.
        /// </summary>
        protected virtual void OnSearch(SearchEventArgs arg)
        {
            var Handler = this.mSearchButtonClicked;
            if ( Handler != null )
            {
                Handler(this, arg);
            }

            if (arg.Content != null && arg.Content.Length > 0)
            {
                this.textBox.AutoCompleteCustomSource.Add(arg.Content);              
            }
        }

        /// <summary>
        /// Fires only for non-blank text, and subscribers receive the trimmed text: "  foo "
        /// arrives as "foo".
        /// </summary>
        public void Search()
        {
            if (this.textBox.Text.Trim().Length > 0)
            {
                OnSearch(new SearchEventArgs(this.textBox.Text.Trim()));                
            }
        }

        /// <summary>
        /// The check uses the untrimmed length, so text made only of spaces suppresses the prompt.
        /// </summary>
        private void DrawPromptText(Graphics graph)
        {
           if (this.textBox.Text.Length <= 0)
            {
                 TextRenderer.DrawText(graph, PromptText, PromptTextFont, GetTextRextangle(), PromptTextColor, TextFormatFlags.VerticalCenter);
            }
        }

        /// <summary>
        /// Runs from x 5 up to the button strip. With a 150x20 client area and a 24-pixel strip
        /// this gives (5, 0, 121, 19).
        /// </summary>
        private Rectangle GetTextRextangle()
        {
            return new Rectangle(5, 0, (this.ClientSize.Width - this.ButtonWidth - 5), this.ClientSize.Height - 1);
        }

        /// <summary>
        /// Used both for drawing and for hit-testing in OnMouseMove and OnMouseClick. With a 150x20
        /// client area it gives (126, 0, 23, 19).
        /// </summary>
        private Rectangle GetIconRectangle()
        {
            return new Rectangle(this.ClientSize.Width - this.ButtonWidth,
                                           0, 
                                           this.ButtonWidth - 1, 
                                           this.ClientSize.Height - 1);
        }

        private void DrawButtonBackground(Graphics graph)
        {
            if (this.MouseOverButton == true)
            {
                Rectangle area = GetIconRectangle();
                // Shrinks the area by 2 at the top and bottom: y 0 and height 19 become y 2 and
                // height 15.
                area.Inflate(0, -2);

                using (GraphicsPath path = GraphicsTools.CreateRoundRectangle(area, 3))
                {
                    using (LinearGradientBrush brush = this.mColor.GetBrush(area, LinearGradientMode.Horizontal))
                    {
                        graph.FillPath(brush, path);
                    }
                }
            }
        }

        private void DrawButtonIcon(Graphics graph, Boolean selected)
        {
            Image image = selected == true ? this.mButtonImageSelected : this.mButtonImage;

            // Centres the image in the strip. With a 150-wide client and a 16-wide image, x = 126
            // + 4 = 130; with a client height of 20, y = 2 + 1 = 3.
            Int32 x = this.ClientSize.Width - this.ButtonWidth + (this.ButtonWidth - image.Width) / 2;
            Int32 y = (this.ClientSize.Height - image.Height) / 2 + 1;

            // The shadow is drawn first so the image lands on top of it.
            GraphicsTools.DrawShadow(graph, image, x, y);
            graph.DrawImage(image, x, y, image.Width, image.Height);
        }

        private void DrawBorder(Graphics graph)
        {
            // The border is drawn only while the pointer hovers or the TextBox is editing.
            if (this.MouseOverControl || this.EditMode == true)
            {
                Pen pen = this.MouseOverControl || this.EditMode == true ? Pens.Blue : Pens.LightBlue;
                graph.DrawRectangle(pen, 0, 0, this.ClientSize.Width - 1, this.ClientSize.Height - 1);

            }
        }

        /// <summary>
        /// Active states get a flat Window fill. The idle state gets ButtonFace plus a vertical
        /// shadow-to-highlight outline, which the early return skips.
        /// </summary>
        private void DrawBackground(Graphics graph, Rectangle rect)
        {
            using (Brush brush = new SolidBrush(this.MouseOverControl || this.EditMode == true ? SystemColors.Window : SystemColors.ButtonFace))
            {
                graph.FillRectangle(brush, rect);
            }

            if (this.MouseOverControl == true || this.EditMode == true)
            {
                return;
            }

            using (LinearGradientBrush brush = new LinearGradientBrush(rect, 
                                                                SystemColors.ButtonShadow,
                                                                SystemColors.ButtonHighlight,
                                                                LinearGradientMode.Vertical))
            {
                using (Pen pen = new Pen(brush))
                {
                    graph.DrawRectangle(pen, 0, 0, rect.Width - 1, rect.Height - 1);
                }
            }
        }

        /// <summary>
        /// Left empty so the default background erase does not run; OnPaint fills the whole client
        /// rectangle itself.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs pevent)
        {

        }

        /// <summary>
        /// The background is drawn first and the icon last, so the icon sits above the button fill
        /// and the border. BackColor is set here so the TextBox can copy it below.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            DrawBackground(e.Graphics, this.ClientRectangle);

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            if (this.MouseOverControl == true || this.EditMode == true)
            {
                this.BackColor = SystemColors.Window;
            }
            else
            {
                this.BackColor = SystemColors.ButtonFace;
            }

            // While active, the TextBox shows black text on Window; while idle, it uses the prompt
            // colour on ButtonFace.
            this.textBox.ForeColor = this.MouseOverControl || this.EditMode == true ? Color.Black : this.PromptTextColor;
            this.textBox.BackColor = this.BackColor;

            DrawPromptText(e.Graphics);
            DrawButtonBackground(e.Graphics);
            DrawBorder(e.Graphics);            
            DrawButtonIcon(e.Graphics, this.MouseOverButton);
        }

        /// <summary>
        /// mMouseOverControl is set directly rather than through its setter, so at most one
        /// Invalidate happens, at the end. The cursor is a hand over the button strip and an I-beam
        /// elsewhere.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            Boolean UpdateScreen = false;

            if (this.mMouseOverControl == false)
            {
                this.mMouseOverControl = true;
                UpdateScreen = true;
            }

            Boolean MouseOverButton = GetIconRectangle().Contains(e.Location);

            if (this.MouseOverButton != MouseOverButton)
            {
                this.MouseOverButton = MouseOverButton;
                UpdateScreen = true;
            }

            System.Windows.Forms.Cursor.Current = this.MouseOverButton == true ? Cursors.Hand : Cursors.IBeam;


            if (UpdateScreen == true)
            {
                Invalidate();
            }

            base.OnMouseMove(e);
        }

        /// <summary>
        /// Because the flags are separate, a leave caused by moving onto the TextBox keeps hover on
        /// through mMouseOverTextBox.
        /// </summary>
        protected override void OnMouseLeave(EventArgs e)
        {
            this.MouseOverControl = false;
            this.MouseOverButton = false;

            base.OnMouseLeave(e);
        }

        /// <summary>
        /// A click in the icon strip searches. Elsewhere the TextBox is fitted to the text area and
        /// centred vertically: with a client height of 20 and a TextBox height of 14, Top = 3 + 1 =
        /// 4. Focus then raises Enter, which turns edit mode on.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            if (GetIconRectangle().Contains(e.Location))
            {
                Search();
            }
            else
            {
                this.textBox.Left = 5;
                this.textBox.Width = this.ClientSize.Width - this.ButtonWidth - this.textBox.Left;
                this.textBox.Top = (this.ClientSize.Height - this.textBox.Height) / 2 + 1;
                this.textBox.Visible = true;
                this.textBox.Focus();
            
                Invalidate();
            }

            base.OnMouseClick(e);
        }

        #region TextBox

        private void textBox_Enter(object sender, EventArgs e)
        {
            this.EditMode = true;
        }

        private void textBox_Leave(object sender, EventArgs e)
        {
            this.EditMode = false;
        }

        private void textBox_MouseMove(object sender, MouseEventArgs e)
        {
            if (this.MouseOverTextBox == false)
            {
                MouseOverTextBox = true;
            }
        }

        private void textBox_MouseLeave(object sender, EventArgs e)
        {
            if (this.MouseOverTextBox == true)
            {
                this.MouseOverTextBox = false;
            }
        }

        /// <summary>
        /// After searching, focus moves to the control itself, so the TextBox's Leave turns edit
        /// mode off and hides the TextBox if its text is blank.
        /// </summary>
        private void textBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                Search();

                if ( this.textBox.Text.Trim().Length > 0)
                {
                    this.textBox.AutoCompleteCustomSource.Add(this.textBox.Text);
                }

                Focus();
            }
        }
        #endregion

        #region Component Designer generated code

        // Clean up any resources being used.
        protected override void Dispose( bool disposing )
        {
            // The prompt font is disposed here because the control owns it through the
            // PromptTextFont setter.
            if( disposing && (components != null) )
            {
                components.Dispose();
            }

            if (disposing && this.PromptTextFont != null)
            {
                this.PromptTextFont.Dispose();
            }

            base.Dispose(disposing);
        }


        /// <summary>
        /// Creates the TextBox hidden and borderless, with SuggestAppend autocomplete fed from the
        /// custom source that OnSearch and the Return key fill, and wires its focus, pointer and
        /// key handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.textBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // textBox
            // 
            this.textBox.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left));
            this.textBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.textBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource;
            this.textBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.textBox.Location = new System.Drawing.Point(0, 0);
            this.textBox.Name = "textBox";
            this.textBox.Size = new System.Drawing.Size(100, 14);
            this.textBox.TabIndex = 0;
            this.textBox.Visible = false;
            this.textBox.Enter += new System.EventHandler(this.textBox_Enter);
            this.textBox.MouseLeave += new System.EventHandler(this.textBox_MouseLeave);
            this.textBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.textBox_MouseMove);
            this.textBox.Leave += new System.EventHandler(this.textBox_Leave);
            this.textBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.textBox_KeyDown);
            // 
            // CCSearchBox
            // 
            this.Controls.Add(this.textBox);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }


    /// <summary>
    /// Event arguments that pass a single Complex value through to the generic base constructor.
    /// </summary>
    public class DataChangeEventArgs : Melrovex.Common.EventArgs<Complex>
    {
        public DataChangeEventArgs(Complex value)
            : base(value)
        {

        }

    }
}
