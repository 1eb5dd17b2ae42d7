using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Base of the document dialogs: a main panel above an OK and a Cancel button. OK calls OnOk and
    /// Cancel OnCancel; a derived dialog checks its input in OnOk and calls the base to close with
    /// DialogResult.OK.
    /// </summary>
    public class DialogBase : Form
    {
        protected Panel mPanelTop;
        protected Label mLabelHint;
        protected Panel mPanelMain;
        protected Button mButtonOK;
        protected Button mButtonCancel;
        private readonly FlowLayoutPanel mButtonsPanel;

        public DialogBase()
        {
            mPanelMain = new Panel { Dock = DockStyle.Fill, Padding = new Padding(8) };
            mButtonOK = new Button { Size = new Size(75, 25) };
            mButtonCancel = new Button { Size = new Size(75, 25) };
            mButtonsPanel = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36, Padding = new Padding(4) };
            mButtonsPanel.Controls.Add(mButtonCancel);
            mButtonsPanel.Controls.Add(mButtonOK);
            // The top panel shows the dialog's hint, and only while there is one.
            mLabelHint = new Label { Dock = DockStyle.Fill, Padding = new Padding(8, 4, 8, 4) };
            mPanelTop = new Panel { Dock = DockStyle.Top, Height = 50, Visible = false };
            mPanelTop.Controls.Add(mLabelHint);
            mLabelHint.TextChanged += (sender, e) => mPanelTop.Visible = !string.IsNullOrEmpty(mLabelHint.Text);
            Controls.Add(mPanelMain);
            Controls.Add(mButtonsPanel);
            Controls.Add(mPanelTop);

            mButtonOK.Click += (sender, e) => OnOk();
            mButtonCancel.Click += (sender, e) => OnCancel();
            AcceptButton = mButtonOK;
            CancelButton = mButtonCancel;

            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(360, 160);
            OnChangeLanguage(null);
        }

        /// <summary>The hint shown above the dialog's main panel.</summary>
        public string BaseHint
        {
            get { return mLabelHint.Text; }
            set { mLabelHint.Text = value; }
        }

        protected virtual void OnChangeLanguage(IResourceManager rm)
        {
            mButtonOK.Text = LanguageResources.GetString("OK");
            mButtonCancel.Text = LanguageResources.GetString("Cancel");
        }

        protected virtual void OnOk()
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        protected virtual void OnCancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Lays the given controls out one under the other in the main panel, each with its label
        /// (a null label spans the row).
        /// </summary>
        protected void AddRows(params object[] labelsAndControls)
        {
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            for (int i = 0; i + 1 < labelsAndControls.Length; i += 2)
            {
                string label = labelsAndControls[i] as string;
                Control control = (Control)labelsAndControls[i + 1];
                control.Dock = DockStyle.Fill;
                if (label == null)
                {
                    table.Controls.Add(control, 0, i / 2);
                    table.SetColumnSpan(control, 2);
                }
                else
                {
                    table.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left }, 0, i / 2);
                    table.Controls.Add(control, 1, i / 2);
                }
            }
            mPanelMain.Controls.Add(table);
        }

        /// <summary>
        /// Shows a check error and keeps the dialog open.
        /// </summary>
        protected void ShowError(string errorText)
        {
            Studio.MsgBox.StudioMessageBox.Show(this, errorText, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}
