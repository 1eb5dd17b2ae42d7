/*
 * A modal log-off dialog that shows one DevicePanel per device passed to LoadData. A panel's
 * log-off click disables the device list, resets the progress bar and raises CloseOnlineDevice.
 * Whoever handles that event reports back through ReportProgress, ChangeStatus and ShowResults,
 * which marshal themselves onto the UI thread. ShowResults or LogOffDeviceUpdateFisnished then
 * re-enable the list. Messages also go into a timestamped history grid, which the details button
 * shows or hides.
 */
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Library.Device;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Security.Dialogs
{
	public class CloseConnectionDialog : Form, ICloseConnectionDialog
	{
		/// <summary>
		/// Signature ChangeStatus needs so it can re-invoke itself through Control.Invoke with two
		/// arguments.
		/// </summary>
		private delegate void ChangeStatusDelegate(string message, bool isStatusMessage);

		/// <summary>
		/// Starts true, which matches the OK button text that ChangeLanguage sets at construction.
		/// </summary>
		private bool mShowCloseStudioButton = true;

		private System.ComponentModel.IContainer components;

		protected Button mButtonOK;

		protected Panel mPanelMain;

		private PictureBox mPictureBox;

		internal Label mLabelHint;

		protected Panel mPanelTop;

		protected FlowLayoutPanel mButtonsPanel;

		private TableLayoutPanel tableLayoutPanel1;

		private TreeColumn mDeviceTypeCol;

		private TreeColumn mResultIndCol;

		private ProgressBar mProgressBar;

		private Label mStatusLabel;

		private DataGridView mHistoryDataGridView;

		private DataGridViewTextBoxColumn mDateTimeColumn;

		private DataGridViewTextBoxColumn mMessageColumn;

		private Button mShowDetailsButton;

		private Button mCancelButton;

		private GlassFlowLayoutPanel mFlowPanel;

		public bool ShowCloseStudioButton
		{
			get
			{
				return mShowCloseStudioButton;
			}
			// True labels OK for closing the studio and hides Cancel; false labels it plain Close
			// and shows Cancel, so the user can dismiss the dialog either way.
			set
			{
				mButtonOK.Text = (value ? LanguageResources.GetString("CloseS1Studio") : LanguageResources.GetString("Close"));
				mCancelButton.Visible = !value;
				mShowCloseStudioButton = value;
				Update();
			}
		}

		/// <summary>
		/// Carries the panel's device arguments unchanged from OnLogOffButtonClick.
		/// </summary>
		public event EventHandler<Melrovex.Common.EventArgs<IDeviceProxy>> CloseOnlineDevice;

		public CloseConnectionDialog()
		{
			InitializeComponent();
			ChangeLanguage();
		}

		/// <summary>
		/// Each panel is made 25 pixels narrower than the flow panel. Calling this again adds more
		/// panels without removing the earlier ones.
		/// </summary>
		public void LoadData(IDeviceProxy[] devices)
		{
			foreach (IDeviceProxy deviceProxy in devices)
			{
				DevicePanel devicePanel = new DevicePanel(deviceProxy);
				devicePanel.OnLogOffClick += OnLogOffButtonClick;
				devicePanel.Width = mFlowPanel.Width - 25;
				mFlowPanel.Controls.Add(devicePanel);
			}
		}

		/// <summary>
		/// Results are matched to panels by DeviceProxy.Equals. For example, an Error result whose
		/// errors include the localized CannotOpenPort text shows ConnectionFail; any other error
		/// list, including an empty one, shows OperationFail. States other than the three handled
		/// leave the text empty.
		/// </summary>
		public void ShowResults(DataDeviceInfo[] devices)
		{
			if (InvokeRequired)
			{
				Invoke(new Action<DataDeviceInfo[]>(ShowResults), new object[1]
				{
					devices
				});
				return;
			}
			// Undoes the disabling done when a log-off was requested.
			mFlowPanel.Enabled = true;
			foreach (DataDeviceInfo dataDeviceInfo in devices)
			{
				foreach (object control in mFlowPanel.Controls)
				{
					if (!(control as Control is DevicePanel devicePanel) || !devicePanel.DeviceProxy.Equals(dataDeviceInfo.DeviceProxy))
					{
						continue;
					}
					string text = string.Empty;
					switch (dataDeviceInfo.DeviceState)
					{
					case DataDeviceInfo.DeviceStateEnum.LoggedOn:
						text = LanguageResources.GetString("LoggedOn");
						break;
					case DataDeviceInfo.DeviceStateEnum.LoggedOff:
						text = LanguageResources.GetString("LoggedOff");
						break;
					case DataDeviceInfo.DeviceStateEnum.Error:
					{
						bool flag = false;
						for (int j = 0; j < dataDeviceInfo.Errors.Count; j++)
						{
							if (dataDeviceInfo.Errors[j].Contains(LanguageResources.GetString("CannotOpenPort")))
							{
								flag = true;
								break;
							}
						}
						if (flag)
						{
							text = LanguageResources.GetString("ConnectionFail");
						}
						else
						{
							text = LanguageResources.GetString("OperationFail");
						}
						break;
					}
					}
					// Only the Error state is flagged as an error to the panel.
					devicePanel.SetResult(text, dataDeviceInfo.DeviceState == DataDeviceInfo.DeviceStateEnum.Error);
				}
			}
			mFlowPanel.Update();
		}

		public void LogOffDeviceUpdateFisnished()
		{
			mFlowPanel.Enabled = true;
		}

		/// <summary>
		/// The value must lie within the bar's Minimum and Maximum, or ProgressBar throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public void ReportProgress(int progress)
		{
			if (InvokeRequired)
			{
				Invoke(new Action<int>(ReportProgress), new object[1]
				{
					progress
				});
			}
			else
			{
				mProgressBar.Value = progress;
			}
		}

		/// <summary>
		/// Every message is logged in the grid with the local time; only status messages also
		/// replace the label text.
		/// </summary>
		public void ChangeStatus(string message, bool isStatusMessage)
		{
			if (InvokeRequired)
			{
				Invoke(new ChangeStatusDelegate(ChangeStatus), new object[2]
				{
					message,
					isStatusMessage
				});
				return;
			}
			if (isStatusMessage)
			{
				mStatusLabel.Text = message;
			}
			mHistoryDataGridView.Rows.Add(DateTime.Now.ToLongTimeString(), message);
		}

		private void ChangeLanguage()
		{
			base.Text = LanguageResources.GetString("LogOffActiveDevices");
			mLabelHint.Text = LanguageResources.GetString("TheListedDevice") + "\n" + LanguageResources.GetString("ToLogOffADevice");
			mStatusLabel.Text = LanguageResources.GetString("State");
			mShowDetailsButton.Text = LanguageResources.GetString("ShowDetails");
			mCancelButton.Text = LanguageResources.GetString("Cancel");
			mButtonOK.Text = LanguageResources.GetString("CloseS1Studio");
			mDateTimeColumn.HeaderText = LanguageResources.GetString("Time");
			mMessageColumn.HeaderText = LanguageResources.GetString("Message");
		}

		private void OnOKButtonClick(object sender, EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// Disabling the list blocks further log-off clicks until results or
		/// LogOffDeviceUpdateFisnished re-enable it.
		/// </summary>
		private void OnLogOffButtonClick(object sender, Melrovex.Common.EventArgs<IDeviceProxy> e)
		{
			mFlowPanel.Enabled = false;
			mProgressBar.Value = 0;
			if (this.CloseOnlineDevice != null)
			{
				this.CloseOnlineDevice(this, e);
			}
		}

		/// <summary>
		/// The form grows or shrinks by the grid's height, 100 pixels as laid out, so the rest of
		/// the layout keeps its size when the history is toggled.
		/// </summary>
		private void OnShowDetailsButtonClick(object sender, EventArgs e)
		{
			SuspendLayout();
			if (mHistoryDataGridView.Visible)
			{
				mHistoryDataGridView.Visible = false;
				base.Size = new Size(base.Size.Width, base.Size.Height - mHistoryDataGridView.Size.Height);
				mShowDetailsButton.Text = LanguageResources.GetString("ShowDetails");
			}
			else
			{
				mHistoryDataGridView.Visible = true;
				base.Size = new Size(base.Size.Width, base.Size.Height + mHistoryDataGridView.Size.Height);
				mShowDetailsButton.Text = LanguageResources.GetString("HideDetails");
			}
			ResumeLayout();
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
			DataGridViewCellStyle dataGridViewCellStyle = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
			mButtonOK = new Button();
			mPanelMain = new Panel();
			tableLayoutPanel1 = new TableLayoutPanel();
			mProgressBar = new ProgressBar();
			mStatusLabel = new Label();
			mHistoryDataGridView = new DataGridView();
			mDateTimeColumn = new DataGridViewTextBoxColumn();
			mMessageColumn = new DataGridViewTextBoxColumn();
			mDeviceTypeCol = new TreeColumn();
			mResultIndCol = new TreeColumn();
			mButtonsPanel = new FlowLayoutPanel();
			mCancelButton = new Button();
			mShowDetailsButton = new Button();
			mPictureBox = new PictureBox();
			mLabelHint = new Label();
			mPanelTop = new Panel();
			mFlowPanel = new GlassFlowLayoutPanel();
			mPanelMain.SuspendLayout();
			tableLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)mHistoryDataGridView).BeginInit();
			mButtonsPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)mPictureBox).BeginInit();
			mPanelTop.SuspendLayout();
			SuspendLayout();
			mButtonOK.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			mButtonOK.AutoSize = true;
			mButtonOK.DialogResult = DialogResult.OK;
			mButtonOK.Location = new Point(285, 3);
			mButtonOK.Margin = new Padding(3, 3, 0, 3);
			mButtonOK.Name = "mButtonOK";
			mButtonOK.Size = new Size(75, 23);
			mButtonOK.TabIndex = 0;
			mButtonOK.Text = "Close S1 ";
			mButtonOK.UseVisualStyleBackColor = true;
			mButtonOK.Click += OnOKButtonClick;
			mPanelMain.BackColor = Color.White;
			mPanelMain.Controls.Add(tableLayoutPanel1);
			mPanelMain.Dock = DockStyle.Fill;
			mPanelMain.Location = new Point(0, 50);
			mPanelMain.Name = "mPanelMain";
			mPanelMain.Size = new Size(441, 388);
			mPanelMain.TabIndex = 2;
			tableLayoutPanel1.ColumnCount = 4;
			tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 37f));
			tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20f));
			tableLayoutPanel1.Controls.Add(mProgressBar, 2, 6);
			tableLayoutPanel1.Controls.Add(mStatusLabel, 2, 4);
			tableLayoutPanel1.Controls.Add(mHistoryDataGridView, 2, 8);
			tableLayoutPanel1.Controls.Add(mFlowPanel, 2, 2);
			tableLayoutPanel1.Dock = DockStyle.Fill;
			tableLayoutPanel1.Location = new Point(0, 0);
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			tableLayoutPanel1.RowCount = 10;
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			tableLayoutPanel1.RowStyles.Add(new RowStyle());
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 2f));
			tableLayoutPanel1.RowStyles.Add(new RowStyle());
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 2f));
			tableLayoutPanel1.RowStyles.Add(new RowStyle());
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 3f));
			tableLayoutPanel1.RowStyles.Add(new RowStyle());
			tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 3f));
			tableLayoutPanel1.Size = new Size(441, 388);
			tableLayoutPanel1.TabIndex = 0;
			mProgressBar.Dock = DockStyle.Fill;
			mProgressBar.Location = new Point(40, 258);
			mProgressBar.Name = "mProgressBar";
			mProgressBar.Size = new Size(378, 19);
			mProgressBar.TabIndex = 1;
			mStatusLabel.AutoSize = true;
			mStatusLabel.Dock = DockStyle.Fill;
			mStatusLabel.Location = new Point(40, 240);
			mStatusLabel.Name = "mStatusLabel";
			mStatusLabel.Size = new Size(378, 13);
			mStatusLabel.TabIndex = 3;
			mStatusLabel.Text = "Status";
			mStatusLabel.TextAlign = ContentAlignment.MiddleLeft;
			mHistoryDataGridView.AllowUserToAddRows = false;
			mHistoryDataGridView.AllowUserToDeleteRows = false;
			mHistoryDataGridView.AllowUserToResizeColumns = false;
			mHistoryDataGridView.AllowUserToResizeRows = false;
			dataGridViewCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;
			dataGridViewCellStyle.WrapMode = DataGridViewTriState.True;
			mHistoryDataGridView.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle;
			mHistoryDataGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
			mHistoryDataGridView.BackgroundColor = SystemColors.Window;
			mHistoryDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			mHistoryDataGridView.Columns.AddRange(mDateTimeColumn, mMessageColumn);
			dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.TopLeft;
			dataGridViewCellStyle2.BackColor = SystemColors.Window;
			dataGridViewCellStyle2.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
			dataGridViewCellStyle2.ForeColor = SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = DataGridViewTriState.True;
			mHistoryDataGridView.DefaultCellStyle = dataGridViewCellStyle2;
			mHistoryDataGridView.Dock = DockStyle.Fill;
			mHistoryDataGridView.GridColor = SystemColors.Control;
			mHistoryDataGridView.Location = new Point(38, 284);
			mHistoryDataGridView.Margin = new Padding(1);
			mHistoryDataGridView.Name = "mHistoryDataGridView";
			mHistoryDataGridView.ReadOnly = true;
			mHistoryDataGridView.RowHeadersVisible = false;
			mHistoryDataGridView.RowHeadersWidth = 20;
			mHistoryDataGridView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
			dataGridViewCellStyle3.WrapMode = DataGridViewTriState.True;
			mHistoryDataGridView.RowsDefaultCellStyle = dataGridViewCellStyle3;
			mHistoryDataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			mHistoryDataGridView.Size = new Size(382, 100);
			mHistoryDataGridView.StandardTab = true;
			mHistoryDataGridView.TabIndex = 5;
			mHistoryDataGridView.Visible = false;
			mDateTimeColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			mDateTimeColumn.HeaderText = "Time";
			mDateTimeColumn.Name = "mDateTimeColumn";
			mDateTimeColumn.ReadOnly = true;
			mDateTimeColumn.Resizable = DataGridViewTriState.False;
			mDateTimeColumn.Width = 54;
			mMessageColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			mMessageColumn.HeaderText = "Message";
			mMessageColumn.Name = "mMessageColumn";
			mMessageColumn.ReadOnly = true;
			mMessageColumn.Resizable = DataGridViewTriState.False;
			mDeviceTypeCol.SortOrder = SortOrder.None;
			mDeviceTypeCol.Text = "Device Type";
			mDeviceTypeCol.TooltipText = null;
			mDeviceTypeCol.Width = 90;
			mResultIndCol.SortOrder = SortOrder.None;
			mResultIndCol.Text = "Result indication ";
			mResultIndCol.TooltipText = null;
			mResultIndCol.Width = 110;
			mButtonsPanel.BackColor = SystemColors.Control;
			mButtonsPanel.Controls.Add(mCancelButton);
			mButtonsPanel.Controls.Add(mButtonOK);
			mButtonsPanel.Controls.Add(mShowDetailsButton);
			mButtonsPanel.Dock = DockStyle.Bottom;
			mButtonsPanel.FlowDirection = FlowDirection.RightToLeft;
			mButtonsPanel.Location = new Point(0, 438);
			mButtonsPanel.Margin = new Padding(0);
			mButtonsPanel.Name = "mButtonsPanel";
			mButtonsPanel.Size = new Size(441, 30);
			mButtonsPanel.TabIndex = 3;
			mCancelButton.AutoSize = true;
			mCancelButton.DialogResult = DialogResult.Cancel;
			mCancelButton.Location = new Point(363, 3);
			mCancelButton.Name = "mCancelButton";
			mCancelButton.Size = new Size(75, 23);
			mCancelButton.TabIndex = 3;
			mCancelButton.Text = "Cancel";
			mCancelButton.UseVisualStyleBackColor = true;
			mShowDetailsButton.AutoSize = true;
			mShowDetailsButton.Location = new Point(202, 3);
			mShowDetailsButton.Name = "mShowDetailsButton";
			mShowDetailsButton.Size = new Size(77, 23);
			mShowDetailsButton.TabIndex = 2;
			mShowDetailsButton.Text = "Show details";
			mShowDetailsButton.UseVisualStyleBackColor = true;
			mShowDetailsButton.Click += OnShowDetailsButtonClick;
			mPictureBox.Dock = DockStyle.Left;
			mPictureBox.Image = Studio.View.Module.Security.Properties.Resources.IconInfo32;
			mPictureBox.Location = new Point(0, 0);
			mPictureBox.Margin = new Padding(0);
			mPictureBox.Name = "mPictureBox";
			mPictureBox.Size = new Size(37, 50);
			mPictureBox.SizeMode = PictureBoxSizeMode.CenterImage;
			mPictureBox.TabIndex = 1;
			mPictureBox.TabStop = false;
			mLabelHint.Dock = DockStyle.Fill;
			mLabelHint.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
			mLabelHint.ForeColor = Color.Black;
			mLabelHint.ImageAlign = ContentAlignment.MiddleLeft;
			mLabelHint.Location = new Point(37, 0);
			mLabelHint.Name = "mLabelHint";
			mLabelHint.Size = new Size(404, 50);
			mLabelHint.TabIndex = 0;
			mLabelHint.Text = "The listed devices may be active.\r\nTo log off a device press the 'Log off' button.\r\n";
			mLabelHint.TextAlign = ContentAlignment.MiddleLeft;
			mPanelTop.BackColor = Color.Snow;
			mPanelTop.Controls.Add(mLabelHint);
			mPanelTop.Controls.Add(mPictureBox);
			mPanelTop.Dock = DockStyle.Top;
			mPanelTop.Location = new Point(0, 0);
			mPanelTop.Margin = new Padding(0);
			mPanelTop.Name = "mPanelTop";
			mPanelTop.Size = new Size(441, 50);
			mPanelTop.TabIndex = 4;
			mFlowPanel.AutoScroll = true;
			mFlowPanel.AutoScrollMinSize = new Size(0, 218);
			mFlowPanel.AutoSize = true;
			mFlowPanel.BorderStyle = BorderStyle.FixedSingle;
			mFlowPanel.Dock = DockStyle.Fill;
			mFlowPanel.Location = new Point(37, 20);
			mFlowPanel.Margin = new Padding(0);
			mFlowPanel.Name = "mFlowPanel";
			mFlowPanel.Size = new Size(384, 218);
			mFlowPanel.TabIndex = 6;
			AcceptButton = mButtonOK;
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.AutoScroll = true;
			BackColor = Color.White;
			CancelButton = mCancelButton;
			base.ClientSize = new Size(441, 468);
			base.Controls.Add(mPanelMain);
			base.Controls.Add(mPanelTop);
			base.Controls.Add(mButtonsPanel);
			base.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "CloseConnectionDialog";
			base.ShowIcon = false;
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterParent;
			Text = "Log off Active Devices";
			mPanelMain.ResumeLayout(false);
			tableLayoutPanel1.ResumeLayout(false);
			tableLayoutPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)mHistoryDataGridView).EndInit();
			mButtonsPanel.ResumeLayout(false);
			mButtonsPanel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)mPictureBox).EndInit();
			mPanelTop.ResumeLayout(false);
			ResumeLayout(false);
		}

		/// <summary>
		/// Forwards to Form.ShowDialog, so interface callers get OK from the close button or Cancel
		/// from Cancel.
		/// </summary>
		DialogResult ICloseConnectionDialog.ShowDialog()
		{
			return ShowDialog();
		}
	}
}
