using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Model;
using Studio.Infrastructure;

namespace Studio.View.Module.Device.DeviceWizard
{
	/// <summary>
	/// Asks for a device: its name and description (new devices only), protocol (one of the loaded
	/// drivers' protocols), relay type, model, issue and language. The types, models and languages
	/// the drivers read from their data models are offered; the boxes stay editable.
	/// </summary>
	public class DeviceWizard : Form
	{
		private readonly WizardModeEnum mMode;

		private readonly IDataFacade mFacade;

		private TableLayoutPanel mTable;

		private TextBox mTextBoxName;

		private TextBox mTextBoxDescription;

		private ComboBox mComboBoxProtocol;

		private ComboBox mComboBoxType;

		private ComboBox mComboBoxModel;

		private TextBox mTextBoxIssue;

		private ComboBox mComboBoxLanguage;

		private Button mButtonOK;

		private Button mButtonCancel;

		public DeviceWizard(IDataFacade dataFacade)
			: this(dataFacade, WizardModeEnum.AddDevice, string.Empty, string.Empty)
		{
		}

		public DeviceWizard(IDataFacade dataFacade, WizardModeEnum mode, string deviceType, string deviceModel)
		{
			mMode = mode;
			InitializeComponent();
			Text = LanguageResources.GetString(mode == WizardModeEnum.AddDevice ? "NewDevice" : "Model");
			mButtonOK.Text = LanguageResources.GetString("OK");
			mButtonCancel.Text = LanguageResources.GetString("Cancel");

			bool newDevice = mode == WizardModeEnum.AddDevice;
			AddRow("Name", mTextBoxName, newDevice);
			AddRow("Description", mTextBoxDescription, newDevice);
			AddRow("Protocol", mComboBoxProtocol, mode != WizardModeEnum.ConfigureSettingsOnly);
			AddRow("Type", mComboBoxType, true);
			AddRow("Model", mComboBoxModel, true);
			AddRow("Issue", mTextBoxIssue, true);
			AddRow("Language", mComboBoxLanguage, true);

			mComboBoxType.Text = deviceType ?? string.Empty;
			mComboBoxModel.Text = deviceModel ?? string.Empty;

			// The callers that only convert a file pass no facade: the drivers come from the shell's.
			IDataFacade facade = mFacade = dataFacade ?? ServicesManager.Get<IDataFacade>();
			List<int> protocols = new List<int>();
			if (facade != null && facade.Drivers != null)
			{
				foreach (IDriverManager manager in facade.Drivers)
				{
					foreach (int protocol in manager.ProtocolTypes)
					{
						if (protocols.Contains(protocol))
						{
							continue;
						}
						protocols.Add(protocol);
						mComboBoxProtocol.Items.Add(new ProtocolItem(protocol, manager.GetProtocolName(protocol)));
					}
				}
			}
			if (mComboBoxProtocol.Items.Count > 0)
			{
				mComboBoxProtocol.SelectedIndex = 0;
			}
			ValidateInput();
		}

		public string DeviceName
		{
			get { return mTextBoxName.Text.Trim(); }
		}

		public string DeviceDescription
		{
			get { return mTextBoxDescription.Text; }
		}

		public int DeviceProtocolType
		{
			get
			{
				ProtocolItem item = mComboBoxProtocol.SelectedItem as ProtocolItem;
				return item == null ? (int)ProtocolTypeEnum.Unknown : item.Protocol;
			}
		}

		public string DeviceType
		{
			get { return mComboBoxType.Text.Trim(); }
		}

		public string DeviceModel
		{
			get { return mComboBoxModel.Text.Trim(); }
		}

		/// <summary>
		/// The model identifier: the model as chosen.
		/// </summary>
		public string DeviceModelId
		{
			get { return DeviceModel; }
		}

		public string DeviceIssue
		{
			get { return mTextBoxIssue.Text.Trim(); }
		}

		public string DeviceLanguage
		{
			get { return mComboBoxLanguage.Text.Trim(); }
		}

		/// <summary>
		/// The data model: relay type and model as the drivers name their data models.
		/// </summary>
		public string DeviceDataModel
		{
			get
			{
				ALangDesc language = SelectedLanguage();
				if (language != null && !string.IsNullOrEmpty(language.DataModel))
				{
					return language.DataModel;
				}
				return DeviceType.Length == 0 ? DeviceModel : DeviceType + " - " + DeviceModel;
			}
		}

		/// <summary>
		/// Models to choose from; the model box stays editable.
		/// </summary>
		public string[] Models
		{
			set
			{
				string text = mComboBoxModel.Text;
				mComboBoxModel.Items.Clear();
				mComboBoxModel.Items.AddRange(value ?? new string[0]);
				mComboBoxModel.Text = text;
			}
		}

		private void AddRow(string labelKey, Control box, bool visible)
		{
			Label label = new Label { Text = LanguageResources.GetString(labelKey), AutoSize = true, Anchor = AnchorStyles.Left, Visible = visible };
			box.Width = 264;
			box.Visible = visible;
			mTable.Controls.Add(label);
			mTable.Controls.Add(box);
			box.TextChanged += OnInputChanged;
		}

		private void ValidateInput()
		{
			mButtonOK.Enabled = mMode == WizardModeEnum.AddDevice
				? DeviceName.Length > 0 && mComboBoxProtocol.SelectedItem != null
				: DeviceModel.Length > 0;
		}

		private void OnInputChanged(object sender, EventArgs e)
		{
			ValidateInput();
		}

		/// <summary>
		/// The relay types the drivers support (feature 1: settings) for the chosen protocol.
		/// </summary>
		private void OnProtocolChanged(object sender, EventArgs e)
		{
			string text = mComboBoxType.Text;
			mComboBoxType.Items.Clear();
			if (mFacade != null && mFacade.Drivers != null)
			{
				foreach (ARelayType type in mFacade.GetSupoortedDeviceTypes(1))
				{
					if (type.ProtocolType == DeviceProtocolType || mComboBoxProtocol.SelectedItem == null)
					{
						mComboBoxType.Items.Add(type.Name);
					}
				}
			}
			mComboBoxType.Text = text;
			OnTypeChanged(sender, e);
		}

		/// <summary>
		/// The models of the chosen relay type.
		/// </summary>
		private void OnTypeChanged(object sender, EventArgs e)
		{
			ARelayModelCollection models = RelayModels();
			if (models == null)
			{
				return;
			}
			string text = mComboBoxModel.Text;
			mComboBoxModel.Items.Clear();
			foreach (ARelayModel model in models)
			{
				mComboBoxModel.Items.Add(model.Name);
			}
			mComboBoxModel.Text = text;
		}

		/// <summary>
		/// The languages of the chosen model's data models.
		/// </summary>
		private void OnModelChanged(object sender, EventArgs e)
		{
			ARelayModelCollection models = RelayModels();
			ARelayModel model = models == null || !models.Contains(DeviceModel) ? null : models[DeviceModel];
			string text = mComboBoxLanguage.Text;
			mComboBoxLanguage.Items.Clear();
			if (model != null && model.Languages != null)
			{
				model.Languages.Load();
				foreach (ALangDesc language in model.Languages)
				{
					mComboBoxLanguage.Items.Add(language.Name);
				}
			}
			mComboBoxLanguage.Text = text;
			if (mComboBoxLanguage.SelectedIndex < 0 && mComboBoxLanguage.Items.Count > 0)
			{
				mComboBoxLanguage.SelectedIndex = 0;
			}
		}

		/// <summary>
		/// A chosen data model gives its issue and data model name.
		/// </summary>
		private void OnLanguageChanged(object sender, EventArgs e)
		{
			ALangDesc language = SelectedLanguage();
			if (language != null && !string.IsNullOrEmpty(language.Issue))
			{
				mTextBoxIssue.Text = language.Issue;
			}
		}

		private ARelayModelCollection RelayModels()
		{
			if (mFacade == null || mFacade.Drivers == null)
			{
				return null;
			}
			ARelayModelCollection models = mFacade.GetModels(mFacade.GetSupoortedDeviceTypes(1), DeviceType);
			if (models != null)
			{
				models.Load();
			}
			return models;
		}

		private ALangDesc SelectedLanguage()
		{
			ARelayModelCollection models = RelayModels();
			ARelayModel model = models == null || !models.Contains(DeviceModel) ? null : models[DeviceModel];
			if (model == null || model.Languages == null || !model.Languages.Contains(DeviceLanguage))
			{
				return null;
			}
			return model.Languages[DeviceLanguage];
		}

		private void InitializeComponent()
		{
			mTable = new TableLayoutPanel { Location = new Point(12, 12), AutoSize = true, ColumnCount = 2 };
			mTextBoxName = new TextBox();
			mTextBoxDescription = new TextBox();
			mComboBoxProtocol = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
			mComboBoxType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown };
			mComboBoxModel = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown };
			mTextBoxIssue = new TextBox();
			mComboBoxLanguage = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown };
			mButtonOK = new Button { Size = new Size(75, 23), DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
			mButtonCancel = new Button { Size = new Size(75, 23), DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
			mTextBoxName.Name = "mTextBoxName";
			mComboBoxProtocol.Name = "mComboBoxProtocol";
			mComboBoxType.Name = "mComboBoxType";
			mComboBoxModel.Name = "mComboBoxModel";
			mComboBoxLanguage.Name = "mComboBoxLanguage";
			mComboBoxProtocol.SelectedIndexChanged += OnInputChanged;
			mComboBoxProtocol.SelectedIndexChanged += OnProtocolChanged;
			mComboBoxType.TextChanged += OnTypeChanged;
			mComboBoxModel.TextChanged += OnModelChanged;
			mComboBoxLanguage.SelectedIndexChanged += OnLanguageChanged;

			SuspendLayout();
			ClientSize = new Size(384, 260);
			mButtonOK.Location = new Point(216, 225);
			mButtonCancel.Location = new Point(297, 225);
			Controls.AddRange(new Control[] { mTable, mButtonOK, mButtonCancel });
			AcceptButton = mButtonOK;
			CancelButton = mButtonCancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ResumeLayout(false);
		}

		private class ProtocolItem
		{
			public ProtocolItem(int protocol, string name)
			{
				Protocol = protocol;
				Name = name;
			}

			public int Protocol { get; private set; }

			public string Name { get; private set; }

			public override string ToString()
			{
				return Name;
			}
		}
	}
}
