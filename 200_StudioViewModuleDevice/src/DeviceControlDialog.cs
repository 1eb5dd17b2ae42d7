using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Command;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Supervises a connected device: lists the properties its command control read and runs the
	/// device commands it offers; closing the dialog closes the device session.
	/// </summary>
	public class DeviceControlDialog : Form
	{
		private readonly AbstractCommandControl mCommandControl;

		private ListView mPropertiesListView;

		private ListBox mCommandsListBox;

		private Button mExecuteButton;

		private Label mResultLabel;

		public DeviceControlDialog(string deviceName, AbstractCommandControl commandControl)
		{
			mCommandControl = commandControl;
			InitializeComponent();
			Text = string.Format("{0} - {1}", LanguageResources.GetString("SuperviseDevice"), deviceName);
			mExecuteButton.Text = LanguageResources.GetString("Execute");
			foreach (KeyValuePair<string, string> property in commandControl.Properties)
			{
				mPropertiesListView.Items.Add(new ListViewItem(new[] { property.Key, property.Value }));
			}
			foreach (ICommand command in commandControl.Commands)
			{
				mCommandsListBox.Items.Add(command.Name);
			}
			mExecuteButton.Enabled = false;
		}

		private void OnCommandsSelectedIndexChanged(object sender, System.EventArgs e)
		{
			mExecuteButton.Enabled = mCommandsListBox.SelectedIndex >= 0;
		}

		/// <summary>
		/// Runs the selected command; its index in the control's list is the command id.
		/// </summary>
		private void OnExecuteClick(object sender, System.EventArgs e)
		{
			int index = mCommandsListBox.SelectedIndex;
			bool success = mCommandControl.Commands[index].Execute(index);
			mResultLabel.Text = string.Format("{0}: {1}.", mCommandControl.Commands[index].Name,
				LanguageResources.GetString(success ? "OperationSuccess" : "OperationFail"));
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			mCommandControl.Close();
			base.OnFormClosed(e);
		}

		private void InitializeComponent()
		{
			mPropertiesListView = new ListView();
			mCommandsListBox = new ListBox();
			mExecuteButton = new Button();
			mResultLabel = new Label();
			SuspendLayout();
			mPropertiesListView.Name = "mPropertiesListView";
			mPropertiesListView.View = System.Windows.Forms.View.Details;
			mPropertiesListView.Columns.Add(LanguageResources.GetString("Name"), 160);
			mPropertiesListView.Columns.Add(LanguageResources.GetString("Value"), 160);
			mPropertiesListView.Location = new Point(12, 12);
			mPropertiesListView.Size = new Size(340, 260);
			mCommandsListBox.Name = "mCommandsListBox";
			mCommandsListBox.Location = new Point(364, 12);
			mCommandsListBox.Size = new Size(220, 225);
			mCommandsListBox.SelectedIndexChanged += OnCommandsSelectedIndexChanged;
			mExecuteButton.Name = "mExecuteButton";
			mExecuteButton.Location = new Point(509, 245);
			mExecuteButton.Size = new Size(75, 27);
			mExecuteButton.Click += OnExecuteClick;
			mResultLabel.Name = "mResultLabel";
			mResultLabel.Location = new Point(12, 282);
			mResultLabel.Size = new Size(572, 20);
			ClientSize = new Size(596, 310);
			Controls.AddRange(new Control[] { mPropertiesListView, mCommandsListBox, mExecuteButton, mResultLabel });
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Name = "DeviceControlDialog";
			ResumeLayout(false);
		}
	}
}
