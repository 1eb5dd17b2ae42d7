/*
 * Shows an exception's message, source, target site and stack trace, plus those of its direct
 * inner exception, in a read-only monospaced text box placed over a header image. The constructor
 * builds the controls first, then applies localized captions, then appends the text, since the
 * later steps need the controls to exist. Ignore, Retry and Abort close the dialog with the
 * matching DialogResult, and Copy puts the shown text on the clipboard.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.Common;
using System.Drawing;

namespace Studio.Dialogs
{
	public class ExceptionInfoDialog : Form
	{
        private class CustomRichTextBox : RichTextBox
        {
            public CustomRichTextBox()
            {
                // Assigning Color.Transparent to BackColor throws unless this style is enabled, so
                // the style must be set first.
                this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
                this.BackColor = Color.Transparent;
            }
        }

		private IContainer components;
		private Button buttonIgnore;
		private Button buttonRetry;
		private Button buttonAbort;
		private TableLayoutPanel tableLayoutPanel;
		private Button buttonCopy;
		private Panel panelHeader;
		private Label labelInformation;
		private CustomRichTextBox richTextBox;

        public ExceptionInfoDialog(Exception exp)
		{
			InitializeComponent();

			ChangeLanguage(LanguageResources.Manager);

			AddText(string.Format(LanguageResources.CultureInformation, "{0}:\n", LanguageResources.GetString("Message")));

			if (exp != null)
			{
				AddTextFromException(exp);

				// Only one level of nesting is shown; exceptions deeper than the first inner one
				// are not listed.
				if (exp.InnerException != null)
				{
					AddTextFromException(exp.InnerException);
				}
			}
			else
			{
				AddText(LanguageResources.GetString("ExceptionHandleIsNull") + "\n");
			}
		}


		private void AddTextFromException(System.Exception exp)
		{
			if (exp != null)
			{
				AddText(exp.Message + "\n\n");

				AddText(LanguageResources.GetString("Module") + ":\n");
				AddText(exp.Source + "\n\n");

				AddText(LanguageResources.GetString("Target") + ":\n");
				AddText(exp.TargetSite + "\n\n");

				AddText(LanguageResources.GetString("Stack") + ":\n");
				AddText(exp.StackTrace ?? string.Empty);
			}
		}

		private void AddText(string text, Font font, Color color)
		{
			richTextBox.Text += text;
			// The newly appended text is the last text.Length characters, so selecting that range
			// styles only the new text.
			richTextBox.Select(richTextBox.TextLength - text.Length, text.Length);
			richTextBox.SelectionFont = font;
			richTextBox.SelectionColor = color;
			// Collapsing the selection to the start leaves no text highlighted.
			richTextBox.Select(0, 0);
		}

        private void AddText(string text)
        {
            AddText(text, richTextBox.Font, richTextBox.ForeColor);
        }

        private void OnCopyButtonClick(object sender, EventArgs e)
		{
			// Lines are joined with "\n", and Replace turns them into "\r\n" pairs for the
			// clipboard.
			ClipboardWrapper.SetDataObject(richTextBox.Text.Replace("\n", "\r\n"), true);
		}

		/// <summary>
		/// Change language
		/// </summary>
		public void ChangeLanguage(IResourceManager manager)
		{
			// With no manager, the designer's English captions stay in place.
			if (manager == null)
			{
				return;
			}

			this.buttonIgnore.Text = manager.GetString("&Ignore");
			this.buttonRetry.Text = manager.GetString("&Retry");
			this.buttonAbort.Text = manager.GetString("&Abort");
			this.buttonCopy.Text = manager.GetString("&Copy");

			this.labelInformation.Text = manager.GetString("ThereWasAnUnexpectedErrorInApplication") + ". " + manager.GetString("ThisMayBeDueToAProgrammingBug") + ".";

			this.Text = manager.GetString("ApplicationException");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.richTextBox = new CustomRichTextBox();
			this.buttonIgnore = new Button();
			this.buttonRetry = new Button();
			this.buttonAbort = new Button();
			this.tableLayoutPanel = new TableLayoutPanel();
			this.buttonCopy = new Button();
			this.panelHeader = new Panel();
			this.labelInformation = new Label();
			this.tableLayoutPanel.SuspendLayout();
			this.panelHeader.SuspendLayout();
			this.SuspendLayout();
			// 
			// richTextBox
			// 
			this.richTextBox.AcceptsTab = true;
			this.richTextBox.BackColor = Color.Transparent;
			this.richTextBox.Dock = DockStyle.Bottom;
			this.richTextBox.Font = new Font("Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.richTextBox.Location = new Point(0, 108);
			this.richTextBox.Margin = new Padding(0);
			this.richTextBox.Name = "richTextBox";
			this.richTextBox.ReadOnly = true;
			this.richTextBox.ShowSelectionMargin = true;
			this.richTextBox.Size = new Size(551, 250);
			this.richTextBox.TabIndex = 1;
			this.richTextBox.Text = "";
			this.richTextBox.WordWrap = false;
			// 
			// buttonIgnore
			// 
			this.buttonIgnore.DialogResult = DialogResult.Ignore;
			this.buttonIgnore.Location = new Point(478, 361);
			this.buttonIgnore.Name = "buttonIgnore";
			this.buttonIgnore.Size = new Size(70, 24);
			this.buttonIgnore.TabIndex = 5;
			this.buttonIgnore.Text = "&Ignore";
			this.buttonIgnore.UseVisualStyleBackColor = true;
			// 
			// buttonRetry
			// 
			this.buttonRetry.DialogResult = DialogResult.Retry;
			this.buttonRetry.Location = new Point(402, 361);
			this.buttonRetry.Name = "buttonRetry";
			this.buttonRetry.Size = new Size(70, 24);
			this.buttonRetry.TabIndex = 4;
			this.buttonRetry.Text = "&Retry";
			this.buttonRetry.UseVisualStyleBackColor = true;
			// 
			// buttonAbort
			// 
			this.buttonAbort.DialogResult = DialogResult.Abort;
			this.buttonAbort.Location = new Point(326, 361);
			this.buttonAbort.Name = "buttonAbort";
			this.buttonAbort.Size = new Size(70, 24);
			this.buttonAbort.TabIndex = 3;
			this.buttonAbort.Text = "&Abort";
			this.buttonAbort.UseVisualStyleBackColor = true;
			// 
			// tableLayoutPanel
			// 
			this.tableLayoutPanel.ColumnCount = 5;
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.Controls.Add(this.buttonCopy, 0, 1);
			this.tableLayoutPanel.Controls.Add(this.buttonIgnore, 4, 1);
			this.tableLayoutPanel.Controls.Add(this.buttonRetry, 3, 1);
			this.tableLayoutPanel.Controls.Add(this.buttonAbort, 2, 1);
			this.tableLayoutPanel.Controls.Add(this.panelHeader, 0, 0);
			this.tableLayoutPanel.Dock = DockStyle.Fill;
			this.tableLayoutPanel.Location = new Point(0, 0);
			this.tableLayoutPanel.Margin = new Padding(0);
			this.tableLayoutPanel.Name = "tableLayoutPanel";
			this.tableLayoutPanel.RowCount = 2;
			this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
			this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
			this.tableLayoutPanel.Size = new Size(551, 388);
			this.tableLayoutPanel.TabIndex = 4;
			// 
			// buttonCopy
			// 
			this.buttonCopy.Location = new Point(3, 361);
			this.buttonCopy.Name = "buttonCopy";
			this.buttonCopy.Size = new Size(70, 24);
			this.buttonCopy.TabIndex = 2;
			this.buttonCopy.Text = "&Copy";
			this.buttonCopy.UseVisualStyleBackColor = true;
			this.buttonCopy.Click += new EventHandler(this.OnCopyButtonClick);
			// 
			// panelHeader
			// 
			this.panelHeader.BackgroundImage = Studio.Properties.Resources.AppSplash;
			this.panelHeader.BackgroundImageLayout = ImageLayout.Stretch;
			this.tableLayoutPanel.SetColumnSpan(this.panelHeader, 5);
			this.panelHeader.Controls.Add(this.labelInformation);
			this.panelHeader.Controls.Add(this.richTextBox);
			this.panelHeader.Dock = DockStyle.Fill;
			this.panelHeader.Location = new Point(0, 0);
			this.panelHeader.Margin = new Padding(0);
			this.panelHeader.Name = "panelHeader";
			this.panelHeader.Size = new Size(551, 358);
			this.panelHeader.TabIndex = 0;
			// 
			// labelInformation
			// 
			this.labelInformation.Anchor = AnchorStyles.Left | AnchorStyles.Right;
			this.labelInformation.BackColor = Color.Transparent;
			this.labelInformation.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
			this.labelInformation.Location = new Point(12, 83);
			this.labelInformation.Name = "labelInformation";
			this.labelInformation.Size = new Size(527, 22);
			this.labelInformation.TabIndex = 0;
			this.labelInformation.Text = "There was unexpected error in application. This my be due to a programming bug.";
			this.labelInformation.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// ExceptionInfoDialog
			// 
			this.AccessibleRole = AccessibleRole.Cursor;
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(551, 388);
			this.Controls.Add(this.tableLayoutPanel);
			this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Icon = Studio.Properties.Resources.studioIcon;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ExceptionInfoDialog";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Application Exception";
			this.TopMost = true;
			this.tableLayoutPanel.ResumeLayout(false);
			this.panelHeader.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
