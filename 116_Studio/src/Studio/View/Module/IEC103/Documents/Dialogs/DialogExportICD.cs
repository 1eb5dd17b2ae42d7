/*
 * A dialog that asks for a model from a drop-down list and whether to generate a configured ICD.
 * The caller fills Models before showing it and afterwards reads SelectedModel and
 * GenerateConfiguredICD. OnChangeLanguage sets the hint, title, check box and button texts from
 * language resources.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
	public class DialogExportICD : DialogBase
	{
		private System.ComponentModel.IContainer components = null;
		private TableLayoutPanel mTableLayoutPanel;
		private ComboBox mComboBoxModelsICD;
		private CheckBox mCBConfig;

		public DialogExportICD()
		{
			InitializeComponent();
			InitializeComponentEx();
		}

		public DialogExportICD(String header)
		{
			InitializeComponent();
			InitializeComponentEx();
		}

		private void InitializeComponentEx()
		{
		}

		protected override void OnChangeLanguage(IResourceManager rm)
		{
			BaseHint = LanguageResources.GetString("SelectRequiredBinaryDataModelForIEC61850");
			Text = LanguageResources.GetString("ExportICD");
			mCBConfig.Text = LanguageResources.GetString("GenerateConfiguredICD");
			mButtonOK.Text = LanguageResources.GetString("OK");
			mButtonCancel.Text = LanguageResources.GetString("Cancel");
		}

		#region access
		public System.Collections.Generic.List<String> Models
		{
			set
			{
				// The list becomes the combo box's data source. With the DropDownList style, only
				// its entries can be chosen.
				mComboBoxModelsICD.DataSource = value;
			}
		}
		public bool GenerateConfiguredICD
		{
			get
			{
				return mCBConfig.Checked;
			}
		}
		public String SelectedModel
		{
			get
			{
				// Returns an empty string when nothing is selected, for example when Models was
				// empty.
				if (mComboBoxModelsICD.SelectedItem == null)
					return String.Empty;

				return mComboBoxModelsICD.SelectedItem.ToString();
			}
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.mTableLayoutPanel = new TableLayoutPanel();
			this.mComboBoxModelsICD = new ComboBox();
			this.mCBConfig = new CheckBox();
			this.mPanelMain.SuspendLayout();
			this.mTableLayoutPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// mPanelMain
			// 
			this.mPanelMain.Controls.Add(this.mTableLayoutPanel);
			this.mPanelMain.Size = new System.Drawing.Size(394, 173);
			// 
			// mTableLayoutPanel
			// 
			this.mTableLayoutPanel.ColumnCount = 3;
			this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 88F));
			this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 88F));
			this.mTableLayoutPanel.Controls.Add(this.mComboBoxModelsICD, 1, 1);
			this.mTableLayoutPanel.Controls.Add(this.mCBConfig, 0, 3);
			this.mTableLayoutPanel.Dock = DockStyle.Fill;
			this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
			this.mTableLayoutPanel.Name = "mTableLayoutPanel";
			this.mTableLayoutPanel.RowCount = 4;
			this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 40F));
			this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 29F));
			this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 60F));
			this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
			this.mTableLayoutPanel.Size = new System.Drawing.Size(394, 173);
			this.mTableLayoutPanel.TabIndex = 0;
			// 
			// mComboBoxModelsICD
			// 
			this.mComboBoxModelsICD.Dock = DockStyle.Fill;
			this.mComboBoxModelsICD.DropDownStyle = ComboBoxStyle.DropDownList;
			this.mComboBoxModelsICD.FormattingEnabled = true;
			this.mComboBoxModelsICD.Location = new System.Drawing.Point(91, 47);
			this.mComboBoxModelsICD.Name = "mComboBoxModelsICD";
			this.mComboBoxModelsICD.Size = new System.Drawing.Size(212, 23);
			this.mComboBoxModelsICD.TabIndex = 0;
			// 
			// mCBConfig
			// 
			this.mCBConfig.AutoSize = true;
			this.mTableLayoutPanel.SetColumnSpan(this.mCBConfig, 3);
			this.mCBConfig.Location = new System.Drawing.Point(20, 143);
			this.mCBConfig.Margin = new Padding(20, 3, 3, 10);
			this.mCBConfig.Name = "mCBConfig";
			this.mCBConfig.Size = new System.Drawing.Size(143, 19);
			this.mCBConfig.TabIndex = 1;
			this.mCBConfig.Text = "GenerateConfiguredICD";
			this.mCBConfig.UseVisualStyleBackColor = true;
			// 
			// DialogExportICD
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 15F);
			this.ClientSize = new System.Drawing.Size(394, 253);
			this.Name = "DialogExportICD";
			this.mPanelMain.ResumeLayout(false);
			this.mTableLayoutPanel.ResumeLayout(false);
			this.mTableLayoutPanel.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
