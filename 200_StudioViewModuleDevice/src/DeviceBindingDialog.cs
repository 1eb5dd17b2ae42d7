using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Lists devices with a check box each: the devices bound to a template, or the templates a
	/// device can be bound to (then at most one is checked).
	/// </summary>
	public class DeviceBindingDialog : Form
	{
		private CheckedListBox mDevicesList;

		private Button mButtonOK;

		private Button mButtonCancel;

		private readonly bool mSingleChoice;

		public DeviceBindingDialog(string title, IEnumerable<DataDevice> devices, Predicate<DataDevice> isChecked, bool singleChoice)
		{
			mSingleChoice = singleChoice;
			InitializeComponent();
			Text = title;
			foreach (DataDevice device in devices)
			{
				mDevicesList.Items.Add(new DeviceItem(device), isChecked(device));
			}
			mButtonOK.Text = LanguageResources.GetString("OK");
			mButtonCancel.Text = LanguageResources.GetString("Cancel");
		}

		public List<DataDevice> CheckedDevices
		{
			get
			{
				List<DataDevice> result = new List<DataDevice>();
				foreach (DeviceItem item in mDevicesList.CheckedItems)
				{
					result.Add(item.Device);
				}
				return result;
			}
		}

		private void OnItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (!mSingleChoice || e.NewValue != CheckState.Checked)
			{
				return;
			}
			foreach (int index in mDevicesList.CheckedIndices)
			{
				if (index != e.Index)
				{
					mDevicesList.SetItemCheckState(index, CheckState.Unchecked);
				}
			}
		}

		private void InitializeComponent()
		{
			mDevicesList = new CheckedListBox { Location = new Point(12, 12), Size = new Size(300, 184), CheckOnClick = true };
			mButtonOK = new Button { Location = new Point(156, 206), Size = new Size(75, 23), DialogResult = DialogResult.OK };
			mButtonCancel = new Button { Location = new Point(237, 206), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };
			mDevicesList.ItemCheck += OnItemCheck;

			SuspendLayout();
			ClientSize = new Size(324, 241);
			Controls.AddRange(new Control[] { mDevicesList, mButtonOK, mButtonCancel });
			AcceptButton = mButtonOK;
			CancelButton = mButtonCancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ResumeLayout(false);
		}

		private class DeviceItem
		{
			public DeviceItem(DataDevice device)
			{
				Device = device;
			}

			public DataDevice Device { get; private set; }

			public override string ToString()
			{
				return Device.Name;
			}
		}
	}
}
