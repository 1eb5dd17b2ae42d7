/*
 * Modal dialog that asks for one integer within a caller-given range; OK and Cancel close it with
 * their dialog results, and the caller then reads NumberValue.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Studio.View.Panel.Options.Properties;

namespace Studio.View.Panel.Options.Dialogs {
	public class DialogEditNumber : Form {
		#region Fields

		private IContainer components;
		private TableLayoutPanel mTableLayoutPanel;
		private Label mInfoLabel;
		private PictureBox mPictureBox;
		private Label label1;
		private FlowLayoutPanel mFlowLayoutPanel;
		private Button mOkBtn;
		private Button mCancelBtn;
		private Label mSelectLabel;
		private NumericUpDown mValue;

		#endregion

		#region Constructor

		public DialogEditNumber(int value, int minValue, int maxValue, string title, string info) {
			InitializeComponent();

			// Bounds are set before Value because NumericUpDown throws ArgumentOutOfRangeException
			// for a Value outside Minimum..Maximum; this also replaces the designer's Maximum of
			// 100000.
			mValue.Minimum = minValue;
			mValue.Maximum = maxValue;

			mValue.Value = value;
			// A null or empty title or info keeps the designer's default text.
			if (!String.IsNullOrEmpty(title)) {
				Text = title;
			}
			if (!String.IsNullOrEmpty(info)) {
				mInfoLabel.Text = info;
			}
		}

		#endregion

		public int NumberValue {
			get { return (int)mValue.Value; }
		}

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Designer

		private void InitializeComponent() {
			mTableLayoutPanel = new TableLayoutPanel();
			mInfoLabel = new Label();
			mPictureBox = new PictureBox();
			label1 = new Label();
			mFlowLayoutPanel = new FlowLayoutPanel();
			mCancelBtn = new Button();
			mOkBtn = new Button();
			mSelectLabel = new Label();
			mValue = new NumericUpDown();
			mTableLayoutPanel.SuspendLayout();
			((ISupportInitialize)mPictureBox).BeginInit();
			mFlowLayoutPanel.SuspendLayout();
			((ISupportInitialize)mValue).BeginInit();
			SuspendLayout();
			// 
			// mTableLayoutPanel
			// 
			mTableLayoutPanel.ColumnCount = 2;
			mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			mTableLayoutPanel.Controls.Add(mInfoLabel, 1, 0);
			mTableLayoutPanel.Controls.Add(mPictureBox, 0, 0);
			mTableLayoutPanel.Dock = DockStyle.Top;
			mTableLayoutPanel.Location = new Point(0, 0);
			mTableLayoutPanel.Name = "mTableLayoutPanel";
			mTableLayoutPanel.RowCount = 1;
			mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			mTableLayoutPanel.Size = new Size(361, 58);
			mTableLayoutPanel.TabIndex = 6;
			// 
			// mInfoLabel
			// 
			mInfoLabel.AutoSize = true;
			mInfoLabel.BackColor = Color.Transparent;
			mInfoLabel.Dock = DockStyle.Fill;
			mInfoLabel.ForeColor = Color.Gray;
			mInfoLabel.Location = new Point(41, 0);
			mInfoLabel.Name = "mInfoLabel";
			mInfoLabel.Size = new Size(317, 58);
			mInfoLabel.TabIndex = 9;
			mInfoLabel.Text = "Here, you can edit connection parameters.";
			mInfoLabel.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// mPictureBox
			// 
			mPictureBox.Anchor = AnchorStyles.None;
			mPictureBox.Image = Resources.IconInfo32;
			mPictureBox.Location = new Point(3, 13);
			mPictureBox.Name = "mPictureBox";
			mPictureBox.Size = new Size(32, 32);
			mPictureBox.SizeMode = PictureBoxSizeMode.AutoSize;
			mPictureBox.TabIndex = 10;
			mPictureBox.TabStop = false;
			// 
			// label1
			// 
			label1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			label1.BackColor = SystemColors.Control;
			label1.ForeColor = SystemColors.Control;
			label1.Location = new Point(-3, 57);
			label1.Name = "label1";
			label1.Size = new Size(366, 1);
			label1.TabIndex = 7;
			// 
			// mFlowLayoutPanel
			// 
			mFlowLayoutPanel.AutoSize = true;
			mFlowLayoutPanel.BackColor = SystemColors.Control;
			mFlowLayoutPanel.Controls.Add(mCancelBtn);
			mFlowLayoutPanel.Controls.Add(mOkBtn);
			mFlowLayoutPanel.Dock = DockStyle.Bottom;
			mFlowLayoutPanel.FlowDirection = FlowDirection.RightToLeft;
			mFlowLayoutPanel.Location = new Point(0, 184);
			mFlowLayoutPanel.Name = "mFlowLayoutPanel";
			mFlowLayoutPanel.Size = new Size(361, 29);
			mFlowLayoutPanel.TabIndex = 9;
			// 
			// mCancelBtn
			// 
			mCancelBtn.DialogResult = DialogResult.Cancel;
			mCancelBtn.Location = new Point(283, 3);
			mCancelBtn.Name = "mCancelBtn";
			mCancelBtn.Size = new Size(75, 23);
			mCancelBtn.TabIndex = 1;
			mCancelBtn.Text = "Cancel";
			mCancelBtn.UseVisualStyleBackColor = true;
			// 
			// mOkBtn
			// 
			mOkBtn.DialogResult = DialogResult.OK;
			mOkBtn.Location = new Point(202, 3);
			mOkBtn.Name = "mOkBtn";
			mOkBtn.Size = new Size(75, 23);
			mOkBtn.TabIndex = 0;
			mOkBtn.Text = "OK";
			mOkBtn.UseVisualStyleBackColor = true;
			// 
			// mSelectLabel
			// 
			mSelectLabel.AutoSize = true;
			mSelectLabel.Location = new Point(121, 86);
			mSelectLabel.Name = "mSelectLabel";
			mSelectLabel.Size = new Size(53, 13);
			mSelectLabel.TabIndex = 10;
			mSelectLabel.Text = "Set &value";
			// 
			// mValue
			// 
			mValue.Anchor = AnchorStyles.Left;
			mValue.Location = new Point(124, 104);
			mValue.Maximum = 100000;
			mValue.Name = "mValue";
			mValue.Size = new Size(116, 22);
			mValue.TabIndex = 18;
			// 
			// DialogEditNumber
			// 
			AcceptButton = mOkBtn;
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = Color.White;
			CancelButton = mCancelBtn;
			ClientSize = new Size(361, 213);
			Controls.Add(mValue);
			Controls.Add(mSelectLabel);
			Controls.Add(mFlowLayoutPanel);
			Controls.Add(label1);
			Controls.Add(mTableLayoutPanel);
			Font = new Font("Tahoma", 8.25F);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "DialogEditNumber";
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "Parameter editor";
			mTableLayoutPanel.ResumeLayout(false);
			mTableLayoutPanel.PerformLayout();
			((ISupportInitialize)mPictureBox).EndInit();
			mFlowLayoutPanel.ResumeLayout(false);
			((ISupportInitialize)mValue).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}

		#endregion
	}
}
