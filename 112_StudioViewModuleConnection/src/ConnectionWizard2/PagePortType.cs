/*
 * A wizard page that offers up to six clickable links, one per port type. Clicking a link parses
 * the index from its Tag, stores it as Selection and moves the wizard to the next page. The host
 * can retitle links with SetProtocolItem and hide trailing ones with SetProtocolsNumber. While the
 * page is shown, Next is hidden, so the only way forward is a link. When the page becomes visible
 * again, the link chosen earlier gets focus.
 */
using Melrovex.Globalization;
using Studio.View.Controls;
using Studio.View.Controls.Wizard;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Connection.ConnectionWizard2
{
	public class PagePortType : WizardPageBase
	{
		/// <summary>
		/// Values equal the Tag strings "0" to "5" and the indexes into mLinks; None (-1) means
		/// nothing is chosen.
		/// </summary>
		public enum SelectionOptions
		{
			None = -1,
			Port1 = 0,
			Port2 = 1,
			Port3 = 2,
			Port4 = 3,
			Port5 = 4,
			Port6 = 5,
		}

		private int mSelection;
		public int Selection
		{
			get
			{
				return this.mSelection;
			}
		}

		public PagePortType()
			: this(null)
		{
		}

		/// <summary>
		/// Equals the six entries of mLinks and bounds every index check below.
		/// </summary>
		private int OPTIONS_NUM = 6;
		private CCLinkControl[] mLinks;

		public PagePortType(WizardFormBase parent)
			: base(parent)
		{
			InitializeComponent();

			// Index 0 to 5 maps to mLCPort1 to mLCPort6, the same order as each control's Tag, so
			// Selection indexes straight into this array.
			this.mLinks = new CCLinkControl[] {
				this.mLCPort1, this.mLCPort2, this.mLCPort3,
				this.mLCPort4, this.mLCPort5, this.mLCPort6,
			};

			this.Text = LanguageResources.GetString("SelectType");
			this.ChangeLanguage(LanguageResources.Manager);

			this.mSelection = (int)SelectionOptions.None;
		}

		protected override void OnShowPage()
		{
			this.mLabelInfo.Select();
			base.OnShowPage();

			base.WizardControl.ButtonNext.Visible = false;
			base.WizardControl.ButtonPrevious.Visible = true;
			base.WizardControl.SetFinish(false);
		}

		public override void Initialize()
		{
			base.Initialize();
		}

		private void OnSelectOption(object sender, EventArgs e)
		{
			// Reset first, so a sender that is not a link, or a Tag that does not parse, leaves
			// None and the wizard stays on this page.
			this.mSelection = (int)SelectionOptions.None;

			CCLinkControl ccl = sender as CCLinkControl;
			if (ccl != null)
			{
				try
				{
					this.mSelection = int.Parse(ccl.Tag.ToString());
				}
				catch { }
			}

			if (this.mSelection >= 0)
			{
				base.WizardControl.PageNext();
			}
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged(e);
			
			if (this.Visible)
			{
				if (mSelection >= 0 && mSelection < OPTIONS_NUM)
				{
					mLinks[mSelection].Select();
				}
			}
		}

		public bool SetProtocolItem(int idx, string title, string description)
		{
			if (idx < 0 || idx >= OPTIONS_NUM)
				return false;

			mLinks[idx].Title = LanguageResources.GetString(title);
			mLinks[idx].Description = LanguageResources.GetString(description);
			return true;
		}

		/// <summary>
		/// Example: 4 shows links 0 to 3, hides 4 and 5, and returns true. 9 is clamped to 6 and
		/// returns false. A negative value becomes 0, which hides every link and still returns
		/// true.
		/// </summary>
		public bool SetProtocolsNumber(int num)
		{
			bool result = true;
			if (num < 0)
			{
				num = 0;
			}

			if (num > OPTIONS_NUM)
			{
				num = OPTIONS_NUM;
				result = false;
			}

			int i = 0;
			for (; i < num; i++)
			{
				SetVisible(i, true);
			}

			for (; i < OPTIONS_NUM; i++)
			{
				SetVisible(i, false);
			}

			return result;
		}

		private void SetVisible(int idx, bool isVisible)
		{
			if (idx < 0 || idx >= OPTIONS_NUM)
				return;

			mLinks[idx].Visible = isVisible;
		}

		public void ChangeLanguage(IResourceManager rm)
		{
			// The label shows the localized string with a period appended.
			this.mLabelInfo.Text = rm.GetString("PleaseSelectTypeOfConnection") + ".";
		}

		private System.Windows.Forms.Label mLabelInfo;
		private CCLinkControl mLCPort1;
		private CCLinkControl mLCPort2;
		private CCLinkControl mLCPort3;
		private CCLinkControl mLCPort4;
		private CCLinkControl mLCPort5;
		private CCLinkControl mLCPort6;
		private TableLayoutPanel mLayoutTLB;
		private IContainer components;

		#region Controls
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.mLabelInfo = new System.Windows.Forms.Label();
            this.mLCPort1 = new Studio.View.Controls.CCLinkControl();
            this.mLCPort2 = new Studio.View.Controls.CCLinkControl();
            this.mLCPort3 = new Studio.View.Controls.CCLinkControl();
            this.mLCPort4 = new Studio.View.Controls.CCLinkControl();
            this.mLCPort5 = new Studio.View.Controls.CCLinkControl();
            this.mLCPort6 = new Studio.View.Controls.CCLinkControl();
            this.mLayoutTLB = new System.Windows.Forms.TableLayoutPanel();
            this.mLayoutTLB.SuspendLayout();
            this.SuspendLayout();
            // 
            // mLabelInfo
            // 
            this.mLabelInfo.AutoSize = true;
            this.mLabelInfo.BackColor = System.Drawing.Color.Transparent;
            this.mLayoutTLB.SetColumnSpan(this.mLabelInfo, 2);
            this.mLabelInfo.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabelInfo.Location = new System.Drawing.Point(23, 20);
            this.mLabelInfo.Name = "mLabelInfo";
            this.mLabelInfo.Size = new System.Drawing.Size(179, 15);
            this.mLabelInfo.TabIndex = 0;
            this.mLabelInfo.Text = "Please select type of connection:";
            // 
            // mLCPort1
            // 
            this.mLCPort1.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort1.Description = "Port type 1 description";
            this.mLCPort1.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort1.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort1.Location = new System.Drawing.Point(43, 45);
            this.mLCPort1.Name = "mLCPort1";
            this.mLCPort1.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort1.Size = new System.Drawing.Size(334, 46);
            this.mLCPort1.TabIndex = 1;
            this.mLCPort1.Tag = "0";
            this.mLCPort1.Text = "Option A";
            this.mLCPort1.Title = "Port type 1";
            this.mLCPort1.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort1.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLCPort2
            // 
            this.mLCPort2.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort2.Description = "Port type 2 description";
            this.mLCPort2.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort2.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort2.Location = new System.Drawing.Point(43, 97);
            this.mLCPort2.Name = "mLCPort2";
            this.mLCPort2.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort2.Size = new System.Drawing.Size(334, 46);
            this.mLCPort2.TabIndex = 2;
            this.mLCPort2.Tag = "1";
            this.mLCPort2.Text = "Option B";
            this.mLCPort2.Title = "Port type 2";
            this.mLCPort2.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort2.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLCPort3
            // 
            this.mLCPort3.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort3.Description = "Port type 3 description";
            this.mLCPort3.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort3.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort3.Location = new System.Drawing.Point(43, 149);
            this.mLCPort3.Name = "mLCPort3";
            this.mLCPort3.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort3.Size = new System.Drawing.Size(334, 46);
            this.mLCPort3.TabIndex = 3;
            this.mLCPort3.Tag = "2";
            this.mLCPort3.Text = "Option C";
            this.mLCPort3.Title = "Port type 3";
            this.mLCPort3.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort3.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLCPort4
            // 
            this.mLCPort4.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort4.Description = "Port type 4 description";
            this.mLCPort4.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort4.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort4.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort4.Location = new System.Drawing.Point(43, 201);
            this.mLCPort4.Name = "mLCPort4";
            this.mLCPort4.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort4.Size = new System.Drawing.Size(334, 46);
            this.mLCPort4.TabIndex = 4;
            this.mLCPort4.Tag = "3";
            this.mLCPort4.Text = "Option D";
            this.mLCPort4.Title = "Port type 4";
            this.mLCPort4.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort4.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLCPort5
            // 
            this.mLCPort5.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort5.Description = "Port type 5 description";
            this.mLCPort5.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort5.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort5.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort5.Location = new System.Drawing.Point(43, 253);
            this.mLCPort5.Name = "mLCPort5";
            this.mLCPort5.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort5.Size = new System.Drawing.Size(334, 46);
            this.mLCPort5.TabIndex = 5;
            this.mLCPort5.Tag = "4";
            this.mLCPort5.Text = "Option E";
            this.mLCPort5.Title = "Port type 5";
            this.mLCPort5.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort5.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLCPort6
            // 
            this.mLCPort6.BackColor = System.Drawing.Color.Transparent;
            this.mLCPort6.Description = "Port type 6 description";
            this.mLCPort6.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLCPort6.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort6.Icon = global::Studio.View.Module.Connection.Properties.Resources.RightArrowHS;
            this.mLCPort6.Location = new System.Drawing.Point(43, 305);
            this.mLCPort6.Name = "mLCPort6";
            this.mLCPort6.Padding = new System.Windows.Forms.Padding(3);
            this.mLCPort6.Size = new System.Drawing.Size(334, 46);
            this.mLCPort6.TabIndex = 6;
            this.mLCPort6.Tag = "5";
            this.mLCPort6.Text = "Option F";
            this.mLCPort6.Title = "Port type 6";
            this.mLCPort6.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLCPort6.SelectLink += new System.EventHandler(this.OnSelectOption);
            // 
            // mLayoutTLB
            // 
            this.mLayoutTLB.ColumnCount = 4;
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.Controls.Add(this.mLCPort1, 2, 3);
            this.mLayoutTLB.Controls.Add(this.mLCPort6, 2, 8);
            this.mLayoutTLB.Controls.Add(this.mLabelInfo, 1, 1);
            this.mLayoutTLB.Controls.Add(this.mLCPort5, 2, 7);
            this.mLayoutTLB.Controls.Add(this.mLCPort2, 2, 4);
            this.mLayoutTLB.Controls.Add(this.mLCPort4, 2, 6);
            this.mLayoutTLB.Controls.Add(this.mLCPort3, 2, 5);
            this.mLayoutTLB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLayoutTLB.Location = new System.Drawing.Point(0, 0);
            this.mLayoutTLB.Name = "mLayoutTLB";
            this.mLayoutTLB.RowCount = 10;
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mLayoutTLB.Size = new System.Drawing.Size(400, 380);
            this.mLayoutTLB.TabIndex = 7;
            // 
            // PagePortType
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.BackColor = System.Drawing.Color.Transparent;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.Controls.Add(this.mLayoutTLB);
            this.Name = "PagePortType";
            this.Size = new System.Drawing.Size(400, 380);
            this.mLayoutTLB.ResumeLayout(false);
            this.mLayoutTLB.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
