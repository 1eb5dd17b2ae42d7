/*
 * A modal message box form with a header, a body text, an icon, buttons and a fade-in. A caller
 * runs one of the Show overloads, which fills the texts, builds the buttons, sets the icon, lays
 * out the buttons and plays a system sound. Show then places the form over the static parent or in
 * the screen center and opens it modally at zero opacity. A timer started on Shown raises the
 * opacity until the form is opaque. A preset button click turns the button's name back into a
 * MessageBoxResult, and closing without such a click yields Cancel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Media;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;

namespace FPN_Editor
{
    [DesignerGenerated()]
    internal partial class frmMsgBox : Form
    {

        // Form overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The components container also owns ShowTimer, because the timer was created with it
            // in InitializeComponent, so disposing it stops the fade timer as well.
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMsgBox));
            this.pnlForm = new System.Windows.Forms.Panel();
            this.tlpMain = new System.Windows.Forms.TableLayoutPanel();
            this.messageHeader = new System.Windows.Forms.Label();
            this.messageText = new System.Windows.Forms.RichTextBox();
            this.pcbIcon = new System.Windows.Forms.PictureBox();
            this.pnlBas = new System.Windows.Forms.Panel();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.ShowTimer = new System.Windows.Forms.Timer(this.components);
            this.pnlForm.SuspendLayout();
            this.tlpMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.pcbIcon).BeginInit();
            this.pnlBas.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlForm
            // 
            this.pnlForm.AutoSize = true;
            this.pnlForm.BackColor = System.Drawing.Color.Transparent;
            this.pnlForm.Controls.Add(this.tlpMain);
            this.pnlForm.Controls.Add(this.pnlBas);
            this.pnlForm.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlForm.Location = new System.Drawing.Point(0, 0);
            this.pnlForm.Name = "pnlForm";
            this.pnlForm.Size = new System.Drawing.Size(198, 111);
            this.pnlForm.TabIndex = 5;
            // 
            // tlpMain
            // 
            this.tlpMain.AutoSize = true;
            this.tlpMain.BackColor = System.Drawing.Color.Transparent;
            this.tlpMain.ColumnCount = 2;
            this.tlpMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tlpMain.Controls.Add(this.messageHeader, 1, 0);
            this.tlpMain.Controls.Add(this.messageText, 1, 1);
            this.tlpMain.Controls.Add(this.pcbIcon, 0, 0);
            this.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlpMain.Location = new System.Drawing.Point(0, 0);
            this.tlpMain.Name = "tlpMain";
            this.tlpMain.RowCount = 2;
            this.tlpMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tlpMain.Size = new System.Drawing.Size(198, 111);
            this.tlpMain.TabIndex = 7;
            // 
            // messageHeader
            // 
            this.messageHeader.AutoSize = true;
            this.messageHeader.Dock = System.Windows.Forms.DockStyle.Fill;
            this.messageHeader.Location = new System.Drawing.Point(41, 0);
            this.messageHeader.Name = "messageHeader";
            this.messageHeader.Size = new System.Drawing.Size(154, 38);
            this.messageHeader.TabIndex = 7;
            this.messageHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // messageText
            // 
            this.messageText.BackColor = System.Drawing.SystemColors.ControlLight;
            this.messageText.Dock = System.Windows.Forms.DockStyle.Fill;
            this.messageText.Location = new System.Drawing.Point(41, 41);
            this.messageText.MinimumSize = new System.Drawing.Size(25, 20);
            this.messageText.Name = "messageText";
            this.messageText.Size = new System.Drawing.Size(154, 67);
            this.messageText.TabIndex = 7;
            this.messageText.Text = "";
            // 
            // pcbIcon
            // 
            this.pcbIcon.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.pcbIcon.Location = new System.Drawing.Point(3, 3);
            this.pcbIcon.MaximumSize = new System.Drawing.Size(32, 32);
            this.pcbIcon.Name = "pcbIcon";
            this.pcbIcon.Size = new System.Drawing.Size(32, 32);
            this.pcbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pcbIcon.TabIndex = 1;
            this.pcbIcon.TabStop = false;
            // 
            // pnlBas
            // 
            this.pnlBas.AutoSize = true;
            this.pnlBas.BackColor = System.Drawing.Color.Transparent;
            this.pnlBas.Controls.Add(this.pnlButtons);
            this.pnlBas.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBas.Location = new System.Drawing.Point(0, 111);
            this.pnlBas.Name = "pnlBas";
            this.pnlBas.Size = new System.Drawing.Size(198, 0);
            this.pnlBas.TabIndex = 6;
            // 
            // pnlButtons
            // 
            this.pnlButtons.AutoSize = true;
            this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlButtons.Location = new System.Drawing.Point(0, 0);
            this.pnlButtons.Name = "pnlButtons";
            this.pnlButtons.Size = new System.Drawing.Size(198, 0);
            this.pnlButtons.TabIndex = 6;
            // 
            // ShowTimer
            // 
            this.ShowTimer.Interval = 30;
            this.ShowTimer.Tick += new System.EventHandler(this.ShowTimer_Tick);
            // 
            // frmMsgBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(198, 111);
            this.Controls.Add(this.pnlForm);
            this.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(150, 150);
            this.Name = "frmMsgBox";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "frmMsgBox Title here...";
            this.TopMost = true;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmMsgBox_FormClosed);
            this.Shown += new System.EventHandler(this.frmMsgBox_Shown);
            this.Resize += new System.EventHandler(this.frmMsgBox_Resize);
            this.pnlForm.ResumeLayout(false);
            this.pnlForm.PerformLayout();
            this.tlpMain.ResumeLayout(false);
            this.tlpMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)this.pcbIcon).EndInit();
            this.pnlBas.ResumeLayout(false);
            this.pnlBas.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        private System.Windows.Forms.Panel pnlForm;
        private System.Windows.Forms.PictureBox pcbIcon;
        /// <summary>
        /// Two columns and two rows: column 0 holds the icon, and column 1 holds the header in row
        /// 0 and the message text in row 1.
        /// </summary>
        internal System.Windows.Forms.TableLayoutPanel tlpMain;
        internal System.Windows.Forms.RichTextBox messageText;
        /// <summary>
        /// Drives the fade-in: each 30 ms tick adds 0.1 to Opacity.
        /// </summary>
        internal System.Windows.Forms.Timer ShowTimer;
        private System.Windows.Forms.Panel pnlBas;
        /// <summary>
        /// Starts empty. AddButton fills it at runtime and UpdateButtonsLayout sets each button's
        /// Left.
        /// </summary>
        internal System.Windows.Forms.Panel pnlButtons;
        private System.Windows.Forms.Label messageHeader;
    }
}

namespace FPN_Editor
{
    internal partial class frmMsgBox
    {
        #region  Variables 
        /// <summary>
        /// Width given to icon column 0 when an icon is shown. With InfoIcon.None the column width
        /// is set to 0 instead.
        /// </summary>
        private const int ICON_PANEL_WIDTH = 50;
        /// <summary>
        /// Pixel gap used between buttons, and at the panel edges by the left, middle and right
        /// layouts.
        /// </summary>
        private const int BORDER_PADDING = 10;

        /// <summary>
        /// Static, so it is shared by every instance. A value set once still applies to later
        /// message boxes, even ones built with the parameterless constructor.
        /// </summary>
        private static Form m_Parent;
        private Graphics m_MeasureGraphics;
        private Buttons m_Buttons;
        /// <summary>
        /// Only the List overload of Show assigns this. Otherwise it stays null and SetButtons adds
        /// no user buttons.
        /// </summary>
        private List<UserButton> m_UserButtons;
        private InfoIcon m_Icon;
        /// <summary>
        /// Overwritten by every Show call before the layout runs.
        /// </summary>
        private ButtonsLayout m_ButtonsLayout = ButtonsLayout.GroupMiddle;
        /// <summary>
        /// Stays None until a preset button is clicked. FormClosed turns a remaining None into
        /// Cancel.
        /// </summary>
        private MessageBoxResult m_Result = MessageBoxResult.None;

        #endregion

        #region  Properties 
        /// <summary>
        /// Static property over m_Parent. Setting it changes the placement of every later Show on
        /// any instance.
        /// </summary>
        public static Form Parent
        {
            get
            {
                return m_Parent;
            }
            set
            {
                m_Parent = value;
            }
        }

        #endregion

        #region  Constructors 
        /// <summary>
        /// Leaves m_Parent untouched, so a parent set by an earlier instance or by the Parent
        /// property still decides the placement.
        /// </summary>
        public frmMsgBox()
        {
            InitializeComponent();
            m_MeasureGraphics = this.CreateGraphics();
            // The text box and the form use the system message-box font. AutoSize buttons take
            // this font too, so their measured widths, which the layout depends on, follow it.
            messageText.Font = SystemFonts.MessageBoxFont;
            this.Font = SystemFonts.MessageBoxFont;
        }

        public frmMsgBox(Form Parent)
        {
            InitializeComponent();
            m_Parent = Parent;
            m_MeasureGraphics = this.CreateGraphics();
            messageText.Font = SystemFonts.MessageBoxFont;
            this.Font = SystemFonts.MessageBoxFont;
        }

        #endregion

        #region  Functions - Shows 

        /// <summary>
        /// Returns only after the modal dialog closes, and the result is whatever m_Result holds at
        /// that point.
        /// </summary>
        public MessageBoxResult Show(string MessageHeader, string Message, string Caption, Buttons ShowButtons, InfoIcon Icon, MessageBoxDefaultButton DefaultButton, ButtonsLayout Layout)
        {
            messageHeader.Text = MessageHeader;
            // Tabs become four spaces before display, and a custom button's Tag later receives
            // this converted text.
            messageText.Text = Message.Replace(Conversions.ToString('\t'), Strings.Space(4));
            this.Text = Caption;

            m_Buttons = ShowButtons;
            m_Icon = Icon;
            m_ButtonsLayout = Layout;

            // SetButtons must run before UpdateButtonsLayout, because the layout reads the buttons
            // and their widths from pnlButtons.Controls.
            SetButtons();
            SetIcon();
            UpdateButtonsLayout();
            PlaySound();

            if (m_Parent == null)
            {
                this.StartPosition = FormStartPosition.CenterScreen;
            }
            else
            {
                this.StartPosition = FormStartPosition.Manual;
                // Centers the form over the parent using the current form size. Example: parent
                // Left 100, Width 800, form Width 200 gives x = 100 + 400 − 100 = 400.
                this.Location = new Point((int)(m_Parent.Left + m_Parent.Width / 2d - this.Width / 2d), (int)(m_Parent.Top + m_Parent.Height / 2d - this.Height / 2d));
            }
            // The form opens fully transparent, and frmMsgBox_Shown starts the timer that fades it
            // in.
            this.Opacity = 0;
            ShowDialog();

            return m_Result;
        }

        /// <summary>
        /// m_Buttons is not assigned here. On a fresh instance it keeps its default None, so only
        /// the user buttons appear.
        /// </summary>
        public MessageBoxResult Show(string MessageHeader, string Message, string Caption, List<UserButton> UserButtons, InfoIcon Icon,MessageBoxDefaultButton DefaultButton, ButtonsLayout Layout)
        {
            messageHeader.Text = MessageHeader;
            messageText.Text = Message.Replace(Conversions.ToString('\t'), Strings.Space(4));
            this.Text = Caption;

            m_UserButtons = UserButtons;
            m_Icon = Icon;
            m_ButtonsLayout = Layout;

            SetButtons();
            SetIcon();
            UpdateButtonsLayout();
            PlaySound();

            if (m_Parent == null)
            {
                this.StartPosition = FormStartPosition.CenterScreen;
            }
            else
            {
                this.StartPosition = FormStartPosition.Manual;
                this.Location = new Point((int)(m_Parent.Left + m_Parent.Width / 2d - this.Width / 2d), (int)(m_Parent.Top + m_Parent.Height / 2d - this.Height / 2d));
            }
            this.Opacity = 0;
            ShowDialog();

            return m_Result;
        }

        #endregion

        #region  Functions - Form 
        /// <summary>
        /// Preset buttons are named with MessageBoxResult member names so Handle_button_Click can
        /// parse the clicked name back. User buttons are then appended after any preset ones.
        /// </summary>
        private void SetButtons()
        {
            switch (m_Buttons)
            {
                case Buttons.AbortRetryIgnore:
                    {
                        AddButton(MessageBoxResult.Abort.ToString());
                        AddButton(MessageBoxResult.Retry.ToString());
                        AddButton(MessageBoxResult.Ignore.ToString());
                        break;
                    }

                case Buttons.OK:
                    {
                        AddButton(MessageBoxResult.OK.ToString());
                        break;
                    }

                case Buttons.OKCancel:
                    {
                        AddButton(MessageBoxResult.OK.ToString());
                        AddButton(MessageBoxResult.Cancel.ToString());
                        break;
                    }

                case Buttons.RetryCancel:
                    {
                        AddButton(MessageBoxResult.Retry.ToString());
                        AddButton(MessageBoxResult.Cancel.ToString());
                        break;
                    }

                case Buttons.YesNo:
                    {
                        AddButton(MessageBoxResult.Yes.ToString());
                        AddButton(MessageBoxResult.No.ToString());
                        break;
                    }

                case Buttons.YesNoCancel:
                    {
                        AddButton(MessageBoxResult.Yes.ToString());
                        AddButton(MessageBoxResult.No.ToString());
                        AddButton(MessageBoxResult.Cancel.ToString());
                        break;
                    }
            }

            if (m_UserButtons != null)
            {
                foreach (UserButton button in m_UserButtons)
                {
                    // A user button with a null handler gets the default click handler. Its Name
                    // must then be a MessageBoxResult member name, or Enum.Parse throws on click.
                    AddButton(button.Name, button.EvtHandler);
                }

            }

        }

        /// <summary>
        /// The Name serves as both the control name and the visible caption. AutoSize makes the
        /// button's width depend on that text and the font.
        /// </summary>
        private void AddButton(string Name, EventHandler CustomAction = null)
        {
            var btn = new Button();
            btn.FlatStyle = FlatStyle.Popup;
            btn.UseVisualStyleBackColor = true;
            btn.Font = SystemFonts.MessageBoxFont;

            btn.Name = Name;
            btn.Text = Name;
            btn.BackColor = Color.Transparent;
            btn.AutoSize = true;
            if (CustomAction is null)
            {
                btn.Click += Handle_button_Click;
            }
            else
            {
                // The message text goes into Tag so the custom handler can read it from the sender
                // button.
                btn.Tag = messageText.Text;
                btn.Click += CustomAction;
            }
            pnlButtons.Controls.Add(btn);
        }

        /// <summary>
        /// With InfoIcon.None the picture is hidden and cleared and the icon column width is set to
        /// 0. Any other value shows the matching system icon and sets the column width to
        /// ICON_PANEL_WIDTH.
        /// </summary>
        private void SetIcon()
        {
            if (m_Icon == InfoIcon.None)
            {
                pcbIcon.Visible = false;
                pcbIcon.Image = null;
                this.tlpMain.ColumnStyles[0].Width = 0;
            }
            else
            {
                pcbIcon.Visible = true;
                this.tlpMain.ColumnStyles[0].Width = ICON_PANEL_WIDTH;
                switch (m_Icon)
                {
                    case InfoIcon.Error:
                        {
                            pcbIcon.Image = SystemIcons.Error.ToBitmap();
                            break;
                        }

                    case InfoIcon.Exclamation:
                        {
                            pcbIcon.Image = SystemIcons.Exclamation.ToBitmap();
                            break;
                        }

                    case InfoIcon.Information:
                        {
                            pcbIcon.Image = SystemIcons.Information.ToBitmap();
                            break;
                        }

                    case InfoIcon.Question:
                        {
                            pcbIcon.Image = SystemIcons.Question.ToBitmap();
                            break;
                        }

                    case InfoIcon.Warning:
                        {
                            pcbIcon.Image = SystemIcons.Warning.ToBitmap();
                            break;
                        }

                    case InfoIcon.Application:
                        {
                            pcbIcon.Image = SystemIcons.Application.ToBitmap();
                            break;
                        }

                    case InfoIcon.Asterisk:
                        {
                            pcbIcon.Image = SystemIcons.Asterisk.ToBitmap();
                            break;
                        }
                }
            }
            // Hides the title-bar icon whatever InfoIcon was chosen.
            this.ShowIcon = false;
        }

        /// <summary>
        /// Runs after the buttons are added and again on every Resize. It computes a start x and a
        /// gap, then places the buttons left to right in pnlButtons.Controls order.
        /// </summary>
        private void UpdateButtonsLayout()
        {
            int iButtons = pnlButtons.Controls.Count;
            if (iButtons < 1)
                return;

            int iStartX = 0;
            int iSpaceBetween = 0;
            switch (m_ButtonsLayout)
            {
                case ButtonsLayout.GroupLeft:
                    {
                        iStartX = BORDER_PADDING;
                        iSpaceBetween = BORDER_PADDING;
                        break;
                    }

                case ButtonsLayout.GroupMiddle:
                    {
                        iSpaceBetween = BORDER_PADDING;
                        int iTotalWidth = 0;
                        for (int i = 0, loopTo = iButtons - 1; i <= loopTo; i++)
                            iTotalWidth += pnlButtons.Controls[i].Width;
                        // Counts padding on both outer sides. Example: buttons 75 and 75 give 150
                        // + 3×10 = 180. With Width 300, the start is (300 − 180) / 2 = 60, so the
                        // buttons sit at 60 and 145.
                        iTotalWidth += (iButtons + 1) * BORDER_PADDING;
                        iStartX = System.Convert.ToInt32((this.Width - iTotalWidth) / 2d);
                        break;
                    }

                case ButtonsLayout.GroupRight:
                    {
                        iSpaceBetween = BORDER_PADDING;
                        // Starts at the right client edge and steps back by each width plus the
                        // padding. Example: client width 300 with two 75-wide buttons gives 300 −
                        // 85 − 85 = 130, so the buttons sit at 130 and 215 and the last one ends
                        // 10 pixels from the edge.
                        iStartX = this.ClientSize.Width;
                        for (int i = 0, loopTo1 = iButtons - 1; i <= loopTo1; i++)
                            iStartX -= pnlButtons.Controls[i].Width + BORDER_PADDING;
                        break;
                    }

                case ButtonsLayout.Separate:
                    {
                        int iTotalWidth = 0;
                        for (int i = 0, loopTo2 = iButtons - 1; i <= loopTo2; i++)
                            iTotalWidth += pnlButtons.Controls[i].Width;
                        // Spreads the free space into equal gaps, one more than the button count.
                        // Example: client width 300 with widths 75 and 75 gives 150 / 3 = 50, so
                        // the buttons sit at 50 and 175.
                        iSpaceBetween = System.Convert.ToInt32((this.ClientSize.Width - iTotalWidth) / (double)(iButtons + 1));
                        iStartX = iSpaceBetween;
                        break;
                    }
            }

            // Every layout ends here. Each button's Left is the running x, which then moves by the
            // gap plus that button's width.
            int iPosX = iStartX;
            foreach (Control ctrl in pnlButtons.Controls)
            {
                ctrl.Left = iPosX;
                iPosX += iSpaceBetween + ctrl.Width;
            }
        }

        #endregion

        #region  Event Handlers 
        /// <summary>
        /// Sets m_Result from the button name. Setting DialogResult closes the modal form, so Show
        /// returns that result.
        /// </summary>
        private void Handle_button_Click(object sender, EventArgs e)
        {
            Button button = sender as Button;
            m_Result = (MessageBoxResult)Enum.Parse(typeof(MessageBoxResult), button.Name);
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Closing through the title bar or any path without a preset click leaves None, which is
        /// reported as Cancel.
        /// </summary>
        private void frmMsgBox_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_Result == MessageBoxResult.None)
            {
                m_Result = MessageBoxResult.Cancel;
            }
        }

        /// <summary>
        /// Starts the fade only once the form is on screen, because Show set Opacity to 0 just
        /// before ShowDialog.
        /// </summary>
        private void frmMsgBox_Shown(object sender, EventArgs e)
        {
            this.ShowTimer.Enabled = true;
        }

        private void ShowTimer_Tick(object sender, EventArgs e)
        {
            // At 0.1 per 30 ms tick, full opacity is reached after about ten ticks, roughly 300
            // ms, and then the timer stops.
            this.Opacity += 0.1;
            if (this.Opacity >= 1.0)
            {
                this.ShowTimer.Enabled = false;
            }
        }
        #endregion

        /// <summary>
        /// Maps the icon to a system sound. Error and Warning both use Hand, and None or any
        /// unlisted value falls to Beep.
        /// </summary>
        private void PlaySound()
        {
            SystemSound sndToPlay = null;
            switch (m_Icon)
            {
                case InfoIcon.Error:
                    {
                        sndToPlay = SystemSounds.Hand;
                        break;
                    }

                case InfoIcon.Exclamation:
                    {
                        sndToPlay = SystemSounds.Exclamation;
                        break;
                    }

                case InfoIcon.Information:
                    {
                        sndToPlay = SystemSounds.Asterisk;
                        break;
                    }

                case InfoIcon.Question:
                    {
                        sndToPlay = SystemSounds.Question;
                        break;
                    }

                case InfoIcon.Warning:
                    {
                        sndToPlay = SystemSounds.Hand;
                        break;
                    }

                case InfoIcon.Application:
                    {
                        sndToPlay = SystemSounds.Beep;
                        break;
                    }

                case InfoIcon.Asterisk:
                    {
                        sndToPlay = SystemSounds.Asterisk;
                        break;
                    }

                default:
                    {
                        sndToPlay = SystemSounds.Beep;
                        break;
                    }
            }

            if (sndToPlay is object)
            {
                sndToPlay.Play();
            }
        }

        /// <summary>
        /// Keeps the buttons positioned when the form size changes. The form is AutoSize, so
        /// content layout can also trigger this.
        /// </summary>
        private void frmMsgBox_Resize(object sender, EventArgs e)
        {
            UpdateButtonsLayout();
        }

        /// <summary>
        /// None matches no case in SetButtons and adds no preset buttons.
        /// </summary>
        public enum Buttons
        {
            None = 0,
            AbortRetryIgnore = 1,
            OK = 2,
            OKCancel = 3,
            RetryCancel = 4,
            YesNo = 5,
            YesNoCancel = 6
        }

        public enum ButtonsLayout
        {
            GroupLeft = 0,
            GroupMiddle = 1,
            GroupRight = 2,
            Separate = 3
        }

        public enum InfoIcon
        {
            None = 0,
            Error = 1,
            Exclamation = 2,
            Information = 3,
            Question = 4,
            Warning = 5,
            Application = 6,
            Asterisk = 7
        }

        /// <summary>
        /// The member names double as button captions and control names. Renaming one changes the
        /// visible text and what Handle_button_Click parses.
        /// </summary>
        public enum MessageBoxResult
        {
            Abort = 0,
            Cancel = 1,
            Ignore = 2,
            No = 3,
            None = 4,
            OK = 5,
            Retry = 6,
            Yes = 7
        }


        // Objects to add to buttonpanel
        public class UserButton
        {
            /// <summary>
            /// Used as the caption and control name. With a null EvtHandler it must match a
            /// MessageBoxResult member name.
            /// </summary>
            public string Name;
            public EventHandler EvtHandler;

            /// <summary>
            /// A null handler means the button gets the default result-setting click handler in
            /// AddButton.
            /// </summary>
            public UserButton(string n, EventHandler eventHandler = null)
            {
                Name = n;
                EvtHandler = eventHandler;
            }
        }

    }
}
