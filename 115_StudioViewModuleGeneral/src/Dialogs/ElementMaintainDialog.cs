using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.General.Dialogs
{
	/// <summary>
	/// Asks for the name and description of a tree element (new substation, voltage level, bay or
	/// user data folder, or an element being edited). OK is refused while the name is empty or
	/// already used by a sibling.
	/// </summary>
	public class ElementMaintainDialog : Form
	{
		/// <summary>
		/// Default maximum length of a tree element name.
		/// </summary>
		public const int TREE_ELEMENT_NAME_SIZE = 64;

		private Label mLabelHint;

		private Label mLabelName;

		private TextBox mTextBoxName;

		private Label mLabelDescription;

		private TextBox mTextBoxDescription;

		private Label mLabelError;

		private Button mButtonOK;

		private Button mButtonCancel;

		private List<string> mAlreadyUsedNames = new List<string>();

		public ElementMaintainDialog(string title)
			: this(title, string.Empty)
		{
		}

		public ElementMaintainDialog(string title, string label)
		{
			InitializeComponent();
			Text = title;
			mLabelHint.Text = label;
			MaxNameLength = TREE_ELEMENT_NAME_SIZE;
			ChangeLanguage();
		}

		public string ElementName
		{
			get { return mTextBoxName.Text.Trim(); }
			set { mTextBoxName.Text = value; }
		}

		public string ElementDescription
		{
			get { return mTextBoxDescription.Text; }
			set { mTextBoxDescription.Text = value; }
		}

		public bool ElementNameEditable
		{
			get { return !mTextBoxName.ReadOnly; }
			set { mTextBoxName.ReadOnly = !value; }
		}

		public bool ElementDescriptionEditable
		{
			get { return !mTextBoxDescription.ReadOnly; }
			set { mTextBoxDescription.ReadOnly = !value; }
		}

		public int MaxNameLength
		{
			get { return mTextBoxName.MaxLength; }
			set { mTextBoxName.MaxLength = value; }
		}

		/// <summary>
		/// Names of the siblings; a name in this list (case ignored) is refused.
		/// </summary>
		public List<string> AlreadyUsedNames
		{
			get { return mAlreadyUsedNames; }
			set { mAlreadyUsedNames = value ?? new List<string>(); ValidateName(); }
		}

		private void ChangeLanguage()
		{
			mLabelName.Text = LanguageResources.GetString("Name");
			mLabelDescription.Text = LanguageResources.GetString("Description");
			mButtonOK.Text = LanguageResources.GetString("OK");
			mButtonCancel.Text = LanguageResources.GetString("Cancel");
		}

		private bool ValidateName()
		{
			string name = ElementName;
			bool used = mAlreadyUsedNames.Exists(n => string.Equals(n, name, StringComparison.OrdinalIgnoreCase));
			mLabelError.Text = used ? LanguageResources.GetString("ElementWithSpecifiedNameAlreadyExist") : string.Empty;
			mButtonOK.Enabled = name.Length > 0 && !used;
			return mButtonOK.Enabled;
		}

		private void OnNameChanged(object sender, EventArgs e)
		{
			ValidateName();
		}

		private void OnOKClick(object sender, EventArgs e)
		{
			if (ValidateName())
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}

		private void InitializeComponent()
		{
			mLabelHint = new Label { Location = new Point(12, 12), Size = new Size(360, 20) };
			mLabelName = new Label { Location = new Point(12, 42), Size = new Size(90, 20) };
			mTextBoxName = new TextBox { Location = new Point(108, 40), Size = new Size(264, 20) };
			mLabelDescription = new Label { Location = new Point(12, 72), Size = new Size(90, 20) };
			mTextBoxDescription = new TextBox { Location = new Point(108, 70), Size = new Size(264, 60), Multiline = true };
			mLabelError = new Label { Location = new Point(12, 138), Size = new Size(360, 20), ForeColor = Color.Red };
			mButtonOK = new Button { Location = new Point(216, 166), Size = new Size(75, 23), Enabled = false };
			mButtonCancel = new Button { Location = new Point(297, 166), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };

			mTextBoxName.TextChanged += OnNameChanged;
			mButtonOK.Click += OnOKClick;

			SuspendLayout();
			ClientSize = new Size(384, 201);
			Controls.AddRange(new Control[] { mLabelHint, mLabelName, mTextBoxName, mLabelDescription, mTextBoxDescription, mLabelError, mButtonOK, mButtonCancel });
			AcceptButton = mButtonOK;
			CancelButton = mButtonCancel;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ResumeLayout(false);
		}
	}
}
