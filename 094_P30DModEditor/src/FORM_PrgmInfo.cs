/*
 * Shows a localized program-information text in a read-only box inside a small window that centres
 * itself over the form that opened it. The constructor stores the calling form, and the Load
 * handler then fills the text, places the window and keeps it on top. The OK button closes it, and
 * so does Escape when the form receives the key press.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor
{
	public class FORM_PrgmInfo : System.Windows.Forms.Form
	{
        private Form m_CallingForm;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.TextBox tbPrgmInfo;
        private System.Windows.Forms.Button btnOK;
		
		// --------------------------------------------------------------------------------
        // Constructors ...
        // --------------------------------------------------------------------------------

        public FORM_PrgmInfo(Form _CallingForm)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Kept only for the centring in the Load handler, so it must not be null by the time
            // the form loads.
            m_CallingForm = _CallingForm;
        }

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


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FORM_PrgmInfo));
            this.tbPrgmInfo = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // tbPrgmInfo
            // 
            this.tbPrgmInfo.BackColor = System.Drawing.SystemColors.ControlLightLight;
            resources.ApplyResources(this.tbPrgmInfo, "tbPrgmInfo");
            this.tbPrgmInfo.Name = "tbPrgmInfo";
            this.tbPrgmInfo.ReadOnly = true;
            this.tbPrgmInfo.ShortcutsEnabled = false;
            this.tbPrgmInfo.TabStop = false;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // FORM_PrgmInfo
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.tbPrgmInfo);
            this.Name = "FORM_PrgmInfo";
            this.Load += new System.EventHandler(this.FORM_PrgmInfo_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FORM_PrgmInfo_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion


        // --------------------------------------------------------------------------------
        // Event handlers ...
        // --------------------------------------------------------------------------------

        private void FORM_PrgmInfo_Load(object sender, System.EventArgs e)
        {
            tbPrgmInfo.Text = P30DMEdt.ResourceManager.GetString("MSG_PrgmInfo");
            // Clears any selection, so the text is not shown highlighted when the box appears.
            tbPrgmInfo.DeselectAll();

            // Centres on the caller. Example: the caller is at X=100 and 600 wide, and this form
            // is 400 wide, so X = 100 + (600 - 400) / 2 = 200. A form wider than its caller gets a
            // negative offset and starts left of it.
            this.Location = new Point(m_CallingForm.Location.X + ((m_CallingForm.Width - this.Width) / 2),
                                      m_CallingForm.Location.Y + ((m_CallingForm.Height - this.Height) / 2));

            TopMost = true;
        }


        private void FORM_PrgmInfo_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                Close();
            }
        }


        private void btnOK_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }
    }
}
