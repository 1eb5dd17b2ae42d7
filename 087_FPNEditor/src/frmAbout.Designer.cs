namespace FPN_Editor
{
	public sealed partial class frmAbout : global::System.Windows.Forms.Form
	{
		private global::System.ComponentModel.IContainer components;
		private global::System.Windows.Forms.Button _cmdOK;
		internal global::System.Windows.Forms.Button cmdOK
		{
			get
			{
				return this._cmdOK;
			}
			set
			{
				global::System.EventHandler value2 = new global::System.EventHandler(OKButton_Click);
				if (this._cmdOK != null)
				{
					this._cmdOK.Click -= value2;
				}
				this._cmdOK = value;
				if (this._cmdOK != null)
				{
					this._cmdOK.Click += value2;
				}
			}
		}
		internal global::System.Windows.Forms.Label lblVersion;
		
		internal global::System.Windows.Forms.Label lblAppVersion;
		
		internal global::System.Windows.Forms.Label lblComponentsTitle;
		
		internal global::System.Windows.Forms.Label lblAppName;
		
		private global::System.Windows.Forms.Timer _ShowTimer;
		internal global::System.Windows.Forms.Timer ShowTimer
		{
			get
			{
				return this._ShowTimer;
			}
			set
			{
				global::System.EventHandler value2 = new global::System.EventHandler(ShowTimer_Tick);
				if (this._ShowTimer != null)
				{
					this._ShowTimer.Tick -= value2;
				}
				this._ShowTimer = value;
				if (this._ShowTimer != null)
				{
					this._ShowTimer.Tick += value2;
				}
			}
		}
		
		private global::System.Windows.Forms.DataGridViewTextBoxColumn Column1;
		
		private global::System.Windows.Forms.DataGridViewTextBoxColumn Column2;
		internal global::System.Windows.Forms.ListView lstInstalledProds
		{
			get
			{
				return this.componentsList;
			}
			set
			{
				this.componentsList = value;
			}
		}
		private global::System.Windows.Forms.ColumnHeader descriptionColumnHeader;
		private global::System.Windows.Forms.ColumnHeader versionColumnHeader;
		internal global::System.Windows.Forms.Label lblBuildVersion;
		internal global::System.Windows.Forms.Label lblBuild;
		private global::System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
		private global::System.Windows.Forms.ListView componentsList;
		private global::System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
		private global::System.Windows.Forms.PictureBox pictureBox1;
		private global::System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
		private global::System.Windows.Forms.Label labelCopyright1;
		private global::System.Windows.Forms.Label labelCopyright2;
		private global::System.Windows.Forms.PictureBox pictureBox2;
		private global::System.Windows.Forms.Panel panel1;

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		[global::System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new global::System.ComponentModel.Container();
			global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(frmAbout));
			this.lblVersion = new global::System.Windows.Forms.Label();
			this.lblAppVersion = new global::System.Windows.Forms.Label();
			this.lblComponentsTitle = new global::System.Windows.Forms.Label();
			this.lblAppName = new global::System.Windows.Forms.Label();
			this._ShowTimer = new global::System.Windows.Forms.Timer(this.components);
			this.lblBuildVersion = new global::System.Windows.Forms.Label();
			this.lblBuild = new global::System.Windows.Forms.Label();
			this.componentsList = new global::System.Windows.Forms.ListView();
			this.descriptionColumnHeader = new global::System.Windows.Forms.ColumnHeader();
			this.versionColumnHeader = new global::System.Windows.Forms.ColumnHeader();
			this.tableLayoutPanel2 = new global::System.Windows.Forms.TableLayoutPanel();
			this._cmdOK = new global::System.Windows.Forms.Button();
			this.tableLayoutPanel3 = new global::System.Windows.Forms.TableLayoutPanel();
			this.pictureBox1 = new global::System.Windows.Forms.PictureBox();
			this.flowLayoutPanel2 = new global::System.Windows.Forms.FlowLayoutPanel();
			this.labelCopyright1 = new global::System.Windows.Forms.Label();
			this.labelCopyright2 = new global::System.Windows.Forms.Label();
			this.pictureBox2 = new global::System.Windows.Forms.PictureBox();
			this.panel1 = new global::System.Windows.Forms.Panel();
			this.Column1 = new global::System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Column2 = new global::System.Windows.Forms.DataGridViewTextBoxColumn();
			this.tableLayoutPanel2.SuspendLayout();
			this.tableLayoutPanel3.SuspendLayout();
			((global::System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.flowLayoutPanel2.SuspendLayout();
			((global::System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
			this.SuspendLayout();
			// 
			// lblVersion
			// 
			resources.ApplyResources(this.lblVersion, "lblVersion");
			this.lblVersion.BackColor = global::System.Drawing.Color.Transparent;
			this.lblVersion.Name = "lblVersion";
			// 
			// lblAppVersion
			// 
			resources.ApplyResources(this.lblAppVersion, "lblAppVersion");
			this.lblAppVersion.BackColor = global::System.Drawing.Color.Transparent;
			this.lblAppVersion.Name = "lblAppVersion";
			// 
			// lblComponentsTitle
			// 
			resources.ApplyResources(this.lblComponentsTitle, "lblComponentsTitle");
			this.lblComponentsTitle.BackColor = global::System.Drawing.Color.Transparent;
			this.tableLayoutPanel2.SetColumnSpan(this.lblComponentsTitle, 3);
			this.lblComponentsTitle.Name = "lblComponentsTitle";
			// 
			// lblAppName
			// 
			resources.ApplyResources(this.lblAppName, "lblAppName");
			this.lblAppName.BackColor = global::System.Drawing.Color.Transparent;
			this.tableLayoutPanel2.SetColumnSpan(this.lblAppName, 3);
			this.lblAppName.ForeColor = global::System.Drawing.Color.FromArgb(0, 149, 48);
			this.lblAppName.Name = "lblAppName";
			this.lblAppName.UseMnemonic = false;
			// 
			// _ShowTimer
			// 
			this._ShowTimer.Interval = 30;
			this._ShowTimer.Tick += new global::System.EventHandler(this.ShowTimer_Tick);
			// 
			// lblBuildVersion
			// 
			this.lblBuildVersion.AutoEllipsis = true;
			this.lblBuildVersion.BackColor = global::System.Drawing.Color.Transparent;
			resources.ApplyResources(this.lblBuildVersion, "lblBuildVersion");
			this.lblBuildVersion.Name = "lblBuildVersion";
			// 
			// lblBuild
			// 
			resources.ApplyResources(this.lblBuild, "lblBuild");
			this.lblBuild.BackColor = global::System.Drawing.Color.Transparent;
			this.lblBuild.Name = "lblBuild";
			// 
			// componentsList
			// 
			this.componentsList.BackColor = global::System.Drawing.Color.White;
			this.componentsList.BorderStyle = global::System.Windows.Forms.BorderStyle.None;
			this.componentsList.Columns.AddRange(new global::System.Windows.Forms.ColumnHeader[] {
				this.descriptionColumnHeader,
				this.versionColumnHeader});
			this.tableLayoutPanel2.SetColumnSpan(this.componentsList, 3);
			resources.ApplyResources(this.componentsList, "componentsList");
			this.componentsList.FullRowSelect = true;
			this.componentsList.GridLines = true;
			this.componentsList.HideSelection = false;
			this.componentsList.MultiSelect = false;
			this.componentsList.Name = "componentsList";
			this.componentsList.ShowGroups = false;
			this.componentsList.UseCompatibleStateImageBehavior = false;
			this.componentsList.View = global::System.Windows.Forms.View.Details;
			// 
			// descriptionColumnHeader
			// 
			resources.ApplyResources(this.descriptionColumnHeader, "descriptionColumnHeader");
			// 
			// versionColumnHeader
			// 
			resources.ApplyResources(this.versionColumnHeader, "versionColumnHeader");
			// 
			// tableLayoutPanel2
			// 
			resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
			this.tableLayoutPanel3.SetColumnSpan(this.tableLayoutPanel2, 2);
			this.tableLayoutPanel2.Controls.Add(this._cmdOK, 2, 5);
			this.tableLayoutPanel2.Controls.Add(this.componentsList, 0, 4);
			this.tableLayoutPanel2.Controls.Add(this.lblBuildVersion, 1, 2);
			this.tableLayoutPanel2.Controls.Add(this.lblAppName, 0, 0);
			this.tableLayoutPanel2.Controls.Add(this.lblComponentsTitle, 0, 3);
			this.tableLayoutPanel2.Controls.Add(this.lblBuild, 0, 2);
			this.tableLayoutPanel2.Controls.Add(this.lblVersion, 0, 1);
			this.tableLayoutPanel2.Controls.Add(this.lblAppVersion, 1, 1);
			this.tableLayoutPanel2.Name = "tableLayoutPanel2";
			// 
			// _cmdOK
			// 
			resources.ApplyResources(this._cmdOK, "_cmdOK");
			this._cmdOK.BackColor = global::System.Drawing.Color.Transparent;
			this._cmdOK.BackgroundImage = global::FPN_Editor.Properties.Resources.greenButtonBackground;
			this._cmdOK.FlatAppearance.BorderSize = 0;
			this._cmdOK.ForeColor = global::System.Drawing.Color.White;
			this._cmdOK.Name = "_cmdOK";
			this._cmdOK.UseVisualStyleBackColor = false;
			this._cmdOK.Click += new global::System.EventHandler(this.OKButton_Click);
			this._cmdOK.MouseEnter += new global::System.EventHandler(this._cmdOK_MouseEnter);
			this._cmdOK.MouseLeave += new global::System.EventHandler(this._cmdOK_MouseLeave);
			// 
			// tableLayoutPanel3
			// 
			resources.ApplyResources(this.tableLayoutPanel3, "tableLayoutPanel3");
			this.tableLayoutPanel3.Controls.Add(this.tableLayoutPanel2, 3, 2);
			this.tableLayoutPanel3.Controls.Add(this.pictureBox1, 4, 4);
			this.tableLayoutPanel3.Controls.Add(this.flowLayoutPanel2, 1, 4);
			this.tableLayoutPanel3.Controls.Add(this.pictureBox2, 0, 2);
			this.tableLayoutPanel3.Controls.Add(this.panel1, 0, 0);
			this.tableLayoutPanel3.Name = "tableLayoutPanel3";
			// 
			// pictureBox1
			// 
			resources.ApplyResources(this.pictureBox1, "pictureBox1");
			this.pictureBox1.BackgroundImage = global::FPN_Editor.Properties.Resources.LifeIsOnBig;
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.TabStop = false;
			// 
			// flowLayoutPanel2
			// 
			resources.ApplyResources(this.flowLayoutPanel2, "flowLayoutPanel2");
			this.tableLayoutPanel3.SetColumnSpan(this.flowLayoutPanel2, 3);
			this.flowLayoutPanel2.Controls.Add(this.labelCopyright1);
			this.flowLayoutPanel2.Controls.Add(this.labelCopyright2);
			this.flowLayoutPanel2.Name = "flowLayoutPanel2";
			// 
			// labelCopyright1
			// 
			resources.ApplyResources(this.labelCopyright1, "labelCopyright1");
			this.labelCopyright1.ForeColor = global::System.Drawing.Color.FromArgb(159, 160, 164);
			this.labelCopyright1.Name = "labelCopyright1";
			// 
			// labelCopyright2
			// 
			resources.ApplyResources(this.labelCopyright2, "labelCopyright2");
			this.labelCopyright2.ForeColor = global::System.Drawing.Color.FromArgb(159, 160, 164);
			this.labelCopyright2.Name = "labelCopyright2";
			// 
			// pictureBox2
			// 
			resources.ApplyResources(this.pictureBox2, "pictureBox2");
			this.pictureBox2.BackgroundImage = global::FPN_Editor.Properties.Resources.puzzlesGrayHorizontalCropped;
			this.tableLayoutPanel3.SetColumnSpan(this.pictureBox2, 2);
			this.pictureBox2.Name = "pictureBox2";
			this.pictureBox2.TabStop = false;
			// 
			// panel1
			// 
			this.panel1.BackColor = global::System.Drawing.Color.FromArgb(61, 205, 88);
			this.tableLayoutPanel3.SetColumnSpan(this.panel1, 6);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// Column1
			// 
			resources.ApplyResources(this.Column1, "Column1");
			this.Column1.Name = "Column1";
			this.Column1.SortMode = global::System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// Column2
			// 
			resources.ApplyResources(this.Column2, "Column2");
			this.Column2.Name = "Column2";
			this.Column2.SortMode = global::System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// frmAbout
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = global::System.Drawing.Color.White;
			this.Controls.Add(this.tableLayoutPanel3);
			this.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmAbout";
			this.ShowInTaskbar = false;
			this.Load += new global::System.EventHandler(this.AboutForm_Load);
			this.Shown += new global::System.EventHandler(this.frmAbout_Shown);
			this.tableLayoutPanel2.ResumeLayout(false);
			this.tableLayoutPanel2.PerformLayout();
			this.tableLayoutPanel3.ResumeLayout(false);
			this.tableLayoutPanel3.PerformLayout();
			((global::System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.flowLayoutPanel2.ResumeLayout(false);
			this.flowLayoutPanel2.PerformLayout();
			((global::System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
