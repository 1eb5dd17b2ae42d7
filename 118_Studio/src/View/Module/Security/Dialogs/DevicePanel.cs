/*
 * A panel that shows one device's name and type, a coloured result message, and a log-off button.
 * Assigning DeviceProxy fills in the name and type labels. SetResult writes the outcome of an
 * action. Clicking the button raises OnLogOffClick with the current proxy, so the subscriber does
 * the actual work and then reports back through SetResult.
 */
using Studio.Data.Library.Device;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Security.Dialogs
{
	public class DevicePanel : UserControl
	{
		private IDeviceProxy mDeviceProxy;

		private IContainer components;

		private Label mDeviceInfoLabel;

		private Button mLogOffButton;

		private TableLayoutPanel mTableLayoutPanel;

		private Label mNameLbl;

		private Label mTypeLbl;

		private Label mDeviceTypeLabel;

		private Label mResultIndicationLbl;

		private Label mResultLabel;

		public IDeviceProxy DeviceProxy
		{
			get
			{
				return mDeviceProxy;
			}
			set
			{
				mDeviceProxy = value;
				// A null proxy is stored, but the labels keep whatever text they showed before.
				if (mDeviceProxy != null)
				{
					mDeviceInfoLabel.Text = mDeviceProxy.Name;
					mDeviceTypeLabel.Text = mDeviceProxy.TypedData.Type;
					if (base.Visible)
					{
						// Update repaints at once rather than waiting for the message loop, and
						// only while the panel is shown.
						Update();
					}
				}
			}
		}

		public event EventHandler<Melrovex.Common.EventArgs<IDeviceProxy>> OnLogOffClick;

		public DevicePanel()
		{
			InitializeComponent();
		}

		public DevicePanel(IDeviceProxy deviceProxy)
			: this()
		{
			DeviceProxy = deviceProxy;
			// ChangeLanguage runs only in this constructor, so the parameterless one keeps the
			// designer captions.
			ChangeLanguage();
		}

		private void ChangeLanguage()
		{
			mNameLbl.Text = LanguageResources.GetString("Name") + ":";
			mTypeLbl.Text = LanguageResources.GetString("Type") + ":";
			mResultIndicationLbl.Text = LanguageResources.GetString("ResultIndication") + ":";
			mLogOffButton.Text = LanguageResources.GetString("LogOffDevice");
		}

		public void SetResult(string message, bool isError)
		{
			mResultLabel.Text = message;
			if (isError)
			{
				mResultLabel.ForeColor = Color.DarkRed;
			}
			else
			{
				mResultLabel.ForeColor = Color.Green;
				// Success disables the button, while an error leaves it enabled so another click
				// raises the event again.
				mLogOffButton.Enabled = false;
			}
			if (base.Visible)
			{
				Update();
			}
		}

		private void mLogOffButton_Click(object sender, EventArgs e)
		{
			// With no subscriber, the click does nothing.
			if (this.OnLogOffClick != null)
			{
				this.OnLogOffClick(this, new Melrovex.Common.EventArgs<IDeviceProxy>(mDeviceProxy));
			}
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
			mDeviceInfoLabel = new System.Windows.Forms.Label();
			mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			mTypeLbl = new System.Windows.Forms.Label();
			mLogOffButton = new System.Windows.Forms.Button();
			mNameLbl = new System.Windows.Forms.Label();
			mDeviceTypeLabel = new System.Windows.Forms.Label();
			mResultIndicationLbl = new System.Windows.Forms.Label();
			mResultLabel = new System.Windows.Forms.Label();
			mTableLayoutPanel.SuspendLayout();
			SuspendLayout();
			mDeviceInfoLabel.AutoEllipsis = true;
			mDeviceInfoLabel.BackColor = System.Drawing.Color.Transparent;
			mDeviceInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			mDeviceInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 238);
			mDeviceInfoLabel.Location = new System.Drawing.Point(109, 0);
			mDeviceInfoLabel.Name = "mDeviceInfoLabel";
			mDeviceInfoLabel.Size = new System.Drawing.Size(203, 23);
			mDeviceInfoLabel.TabIndex = 0;
			mDeviceInfoLabel.Text = "<device>";
			mDeviceInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mTableLayoutPanel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			mTableLayoutPanel.AutoSize = true;
			mTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			mTableLayoutPanel.ColumnCount = 3;
			mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100f));
			mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			mTableLayoutPanel.Controls.Add(mTypeLbl, 0, 1);
			mTableLayoutPanel.Controls.Add(mDeviceInfoLabel, 1, 0);
			mTableLayoutPanel.Controls.Add(mLogOffButton, 2, 0);
			mTableLayoutPanel.Controls.Add(mNameLbl, 0, 0);
			mTableLayoutPanel.Controls.Add(mDeviceTypeLabel, 1, 1);
			mTableLayoutPanel.Controls.Add(mResultIndicationLbl, 0, 2);
			mTableLayoutPanel.Controls.Add(mResultLabel, 1, 2);
			mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
			mTableLayoutPanel.Name = "mTableLayoutPanel";
			mTableLayoutPanel.RowCount = 4;
			mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			mTableLayoutPanel.Size = new System.Drawing.Size(388, 65);
			mTableLayoutPanel.TabIndex = 2;
			mTypeLbl.AutoSize = true;
			mTypeLbl.BackColor = System.Drawing.Color.Transparent;
			mTypeLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			mTypeLbl.Location = new System.Drawing.Point(3, 23);
			mTypeLbl.Name = "mTypeLbl";
			mTypeLbl.Size = new System.Drawing.Size(100, 19);
			mTypeLbl.TabIndex = 5;
			mTypeLbl.Text = "Type:";
			mTypeLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mLogOffButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			mLogOffButton.AutoSize = true;
			mLogOffButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			mLogOffButton.Image = Properties.Resources.ProtectFormHS;
			mLogOffButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mLogOffButton.Location = new System.Drawing.Point(318, 39);
			mLogOffButton.Name = "mLogOffButton";
			mTableLayoutPanel.SetRowSpan(mLogOffButton, 3);
			mLogOffButton.Size = new System.Drawing.Size(67, 23);
			mLogOffButton.TabIndex = 1;
			mLogOffButton.Text = "Log off";
			mLogOffButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mLogOffButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			mLogOffButton.UseVisualStyleBackColor = true;
			mLogOffButton.Click += new System.EventHandler(mLogOffButton_Click);
			mNameLbl.AutoSize = true;
			mNameLbl.BackColor = System.Drawing.Color.Transparent;
			mNameLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			mNameLbl.Location = new System.Drawing.Point(3, 0);
			mNameLbl.Name = "mNameLbl";
			mNameLbl.Size = new System.Drawing.Size(100, 23);
			mNameLbl.TabIndex = 4;
			mNameLbl.Text = "Name:";
			mNameLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mDeviceTypeLabel.AutoEllipsis = true;
			mDeviceTypeLabel.BackColor = System.Drawing.Color.Transparent;
			mDeviceTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			mDeviceTypeLabel.Location = new System.Drawing.Point(109, 23);
			mDeviceTypeLabel.Name = "mDeviceTypeLabel";
			mDeviceTypeLabel.Size = new System.Drawing.Size(203, 19);
			mDeviceTypeLabel.TabIndex = 6;
			mDeviceTypeLabel.Text = "P145";
			mDeviceTypeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mResultIndicationLbl.Dock = System.Windows.Forms.DockStyle.Fill;
			mResultIndicationLbl.Location = new System.Drawing.Point(3, 42);
			mResultIndicationLbl.Name = "mResultIndicationLbl";
			mResultIndicationLbl.Size = new System.Drawing.Size(100, 23);
			mResultIndicationLbl.TabIndex = 0;
			mResultIndicationLbl.Text = "Result indication:";
			mResultIndicationLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			mResultLabel.AutoSize = true;
			mResultLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			mResultLabel.ForeColor = System.Drawing.Color.DarkRed;
			mResultLabel.Location = new System.Drawing.Point(109, 42);
			mResultLabel.Name = "mResultLabel";
			mResultLabel.Size = new System.Drawing.Size(203, 23);
			mResultLabel.TabIndex = 8;
			mResultLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			AutoSize = true;
			AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			Controls.Add(mTableLayoutPanel);
			Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
			Name = "DevicePanel";
			base.Size = new System.Drawing.Size(391, 68);
			mTableLayoutPanel.ResumeLayout(false);
			mTableLayoutPanel.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
