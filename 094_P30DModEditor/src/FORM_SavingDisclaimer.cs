/*
 * Asks the user to confirm saving, showing device type, version, regional language and code,
 * language file, and the regular and user-defined file names passed to the constructor. Save or
 * Cancel records a result in m_DialogResult and closes the window. The caller reads that result
 * through getResult after the window closes. On load the window centres over the calling form and
 * stays on top.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using CsDMod;

namespace P30DModEditor
{
	public class FORM_SavingDisclaimer : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Form m_CallingForm;
		/// <summary>
		/// Kept apart from the form's own DialogResult and filled only by the two buttons. If the
		/// window is closed another way, it keeps its default, DialogResult.None.
		/// </summary>
		private System.Windows.Forms.DialogResult m_DialogResult;

		private System.Windows.Forms.Label lblLine1;
		private System.Windows.Forms.Label lblDevTypeDescriptor;
		private System.Windows.Forms.Label lblDevVersionDescriptor;
		private System.Windows.Forms.Label lblRgnlLanguageDescriptor;
		private System.Windows.Forms.Label lblLine2;
		private System.Windows.Forms.Label lblRgnlLngFileDescriptor;
		private System.Windows.Forms.Label lblDModFilenameSyntax;
		private System.Windows.Forms.Label lblLine3;
		private System.Windows.Forms.Label lblRegularFileName;
		private System.Windows.Forms.Label lblDevType;
		private System.Windows.Forms.Label lblDevVersion;
		private System.Windows.Forms.Label lblRgnlLanguage;
		private System.Windows.Forms.Label lblRgnlLngFile;
		private System.Windows.Forms.Label lblConfirmationText;
		private System.Windows.Forms.Label lblUsrDefFileName;

		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnCancel;


		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public FORM_SavingDisclaimer()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public FORM_SavingDisclaimer(string strDModVersion, string strDeviceType, string strRgnlLngName, string strRgnlLngCode, string strRgnlLngFileID, string strDModNameRegular, string strDModNameUser, Form _CallingForm)
		{
			//  
			// Required for Windows Form Designer support
			//  
			InitializeComponent();

			lblDevType.Text = strDeviceType;
			lblDevVersion.Text = strDModVersion;
			// Name and code are shown together, for example "English / en".
			lblRgnlLanguage.Text = strRgnlLngName + " / " + strRgnlLngCode;
			lblRgnlLngFile.Text = strRgnlLngFileID;
			lblRegularFileName.Text = strDModNameRegular;
            lblUsrDefFileName.Text = strDModNameUser;

            // Needed by the Load handler, so only this constructor suits a window that is actually
            // shown.
            m_CallingForm = _CallingForm;
        }

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			m_DialogResult = DialogResult.OK;
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			m_DialogResult = DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// Meant to be read after the window has closed. Before a button is pressed it returns
		/// DialogResult.None.
		/// </summary>
		public DialogResult getResult()
		{
			return m_DialogResult;
		}

		private void FORM_SavingDisclaimer_Load(object sender, System.EventArgs e)
		{
			// Uses the same centring as the other dialogs: the caller's position plus half the
			// difference in size on each axis.
			this.Location = new Point(m_CallingForm.Location.X + ((m_CallingForm.Width  - this.Width )/2), 
				                      m_CallingForm.Location.Y + ((m_CallingForm.Height - this.Height)/2));
			TopMost = true;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FORM_SavingDisclaimer));
            this.lblLine1 = new System.Windows.Forms.Label();
            this.lblDevTypeDescriptor = new System.Windows.Forms.Label();
            this.lblDevVersionDescriptor = new System.Windows.Forms.Label();
            this.lblRgnlLanguageDescriptor = new System.Windows.Forms.Label();
            this.lblLine2 = new System.Windows.Forms.Label();
            this.lblRgnlLngFileDescriptor = new System.Windows.Forms.Label();
            this.lblDModFilenameSyntax = new System.Windows.Forms.Label();
            this.lblLine3 = new System.Windows.Forms.Label();
            this.lblRegularFileName = new System.Windows.Forms.Label();
            this.lblDevType = new System.Windows.Forms.Label();
            this.lblDevVersion = new System.Windows.Forms.Label();
            this.lblRgnlLanguage = new System.Windows.Forms.Label();
            this.lblRgnlLngFile = new System.Windows.Forms.Label();
            this.lblConfirmationText = new System.Windows.Forms.Label();
            this.lblUsrDefFileName = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblLine1
            // 
            resources.ApplyResources(this.lblLine1, "lblLine1");
            this.lblLine1.Name = "lblLine1";
            // 
            // lblDevTypeDescriptor
            // 
            resources.ApplyResources(this.lblDevTypeDescriptor, "lblDevTypeDescriptor");
            this.lblDevTypeDescriptor.Name = "lblDevTypeDescriptor";
            // 
            // lblDevVersionDescriptor
            // 
            resources.ApplyResources(this.lblDevVersionDescriptor, "lblDevVersionDescriptor");
            this.lblDevVersionDescriptor.Name = "lblDevVersionDescriptor";
            // 
            // lblRgnlLanguageDescriptor
            // 
            resources.ApplyResources(this.lblRgnlLanguageDescriptor, "lblRgnlLanguageDescriptor");
            this.lblRgnlLanguageDescriptor.Name = "lblRgnlLanguageDescriptor";
            // 
            // lblLine2
            // 
            resources.ApplyResources(this.lblLine2, "lblLine2");
            this.lblLine2.Name = "lblLine2";
            // 
            // lblRgnlLngFileDescriptor
            // 
            resources.ApplyResources(this.lblRgnlLngFileDescriptor, "lblRgnlLngFileDescriptor");
            this.lblRgnlLngFileDescriptor.Name = "lblRgnlLngFileDescriptor";
            // 
            // lblDModFilenameSyntax
            // 
            resources.ApplyResources(this.lblDModFilenameSyntax, "lblDModFilenameSyntax");
            this.lblDModFilenameSyntax.Name = "lblDModFilenameSyntax";
            // 
            // lblLine3
            // 
            resources.ApplyResources(this.lblLine3, "lblLine3");
            this.lblLine3.Name = "lblLine3";
            // 
            // lblRegularFileName
            // 
            resources.ApplyResources(this.lblRegularFileName, "lblRegularFileName");
            this.lblRegularFileName.Name = "lblRegularFileName";
            // 
            // lblDevType
            // 
            resources.ApplyResources(this.lblDevType, "lblDevType");
            this.lblDevType.Name = "lblDevType";
            // 
            // lblDevVersion
            // 
            resources.ApplyResources(this.lblDevVersion, "lblDevVersion");
            this.lblDevVersion.Name = "lblDevVersion";
            // 
            // lblRgnlLanguage
            // 
            resources.ApplyResources(this.lblRgnlLanguage, "lblRgnlLanguage");
            this.lblRgnlLanguage.Name = "lblRgnlLanguage";
            // 
            // lblRgnlLngFile
            // 
            resources.ApplyResources(this.lblRgnlLngFile, "lblRgnlLngFile");
            this.lblRgnlLngFile.Name = "lblRgnlLngFile";
            // 
            // lblConfirmationText
            // 
            resources.ApplyResources(this.lblConfirmationText, "lblConfirmationText");
            this.lblConfirmationText.Name = "lblConfirmationText";
            // 
            // lblUsrDefFileName
            // 
            resources.ApplyResources(this.lblUsrDefFileName, "lblUsrDefFileName");
            this.lblUsrDefFileName.Name = "lblUsrDefFileName";
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // FORM_SavingDisclaimer
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblUsrDefFileName);
            this.Controls.Add(this.lblConfirmationText);
            this.Controls.Add(this.lblRgnlLngFile);
            this.Controls.Add(this.lblRgnlLanguage);
            this.Controls.Add(this.lblDevVersion);
            this.Controls.Add(this.lblDevType);
            this.Controls.Add(this.lblRegularFileName);
            this.Controls.Add(this.lblLine3);
            this.Controls.Add(this.lblDModFilenameSyntax);
            this.Controls.Add(this.lblRgnlLngFileDescriptor);
            this.Controls.Add(this.lblLine2);
            this.Controls.Add(this.lblRgnlLanguageDescriptor);
            this.Controls.Add(this.lblDevVersionDescriptor);
            this.Controls.Add(this.lblDevTypeDescriptor);
            this.Controls.Add(this.lblLine1);
            this.Name = "FORM_SavingDisclaimer";
            this.Load += new System.EventHandler(this.FORM_SavingDisclaimer_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
