/*
 * A floating, dockable wizard window that keeps its pages in a linked list and shows one page at a
 * time inside a content panel. Pages are added with PageAdd, OnLoad opens the first one, and every
 * page change goes through the PageCurrent setter. That setter hides the old page, shows the new
 * one, and sets Back and Next for the ends of the list. Buttons, keyboard shortcuts and the public
 * PageNext, PagePrevious, PageFinish and CancelWizard methods all lead to the virtual OnPage
 * methods, so a subclass can change navigation in one place.
 */
using Melrovex.Globalization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using WinFormsUI.Docking;

namespace Studio.View.Controls.Wizard
{
	public class WizardFormBase : DockContent
	{		
		/// <summary>
		/// The list order is the navigation order, and mPageCurrent always holds a node of this
		/// list or null.
		/// </summary>
		private readonly LinkedList<WizardPageBase> mPages = new LinkedList<WizardPageBase>();
		private LinkedListNode<WizardPageBase> mPageCurrent;
		private int mPosition;
		private IContainer components;
		protected Panel mContentPanel;
		private Button mBackButton;
		private Button mNextButton;
		private Button mFinishButton;
		private Button mCancelButton;
		private TableLayoutPanel mTableLayoutPanel;
		private FlowLayoutPanel mButtonsFLP;
		private Panel mSeparatorPanel;

		#region properties

		/// <summary>
		/// There is no separate flag, so this reports the Finish button's visibility.
		/// </summary>
		public bool IsFinish
		{
			get { return this.mFinishButton.Visible; }
			set { this.SetFinish(value); }
		}

		private LinkedList<WizardPageBase> Pages
		{
			get { return this.mPages; }
		}

		public int PagesCount
		{
			get { return this.mPages.Count; }
		}

		#endregion properties

		public void PageAdd(WizardPageBase page)
		{
			this.mPages.AddLast(page);
			// The page number is the count after adding, so numbering starts at 1: the third page
			// added gets Index 3. Adding the same page twice gives two nodes, and its Index is
			// overwritten.
			page.Index = this.mPages.Count;
			page.Dock = DockStyle.Fill;
		}

		public LinkedListNode<WizardPageBase> PageFind(WizardPageBase page)
		{
			// LinkedList.Find returns the first node holding this page, or null if the page was
			// never added.
			return this.Pages.Find(page);
		}

		public void GoToPage(WizardPageBase page)
		{
			// If the page is not in the list, PageCurrent becomes null: the old page is hidden and
			// no page is shown.
			this.PageCurrent = this.PageFind(page);
		}
		
		#region constructor

		public WizardFormBase()
		{
			InitializeComponent();
			InitializeComponentEx();
		}

		private void InitializeComponentEx()
		{
			this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}

		#endregion constructor

		#region gestore eventi

		protected override void OnLoad(EventArgs e)
		{
			// A wizard with no pages opens with no current page.
			if (this.mPages.First != null)
			{			
				// The first page is made current before base.OnLoad, so Load event handlers
				// already see it as the current page.
				this.GoToPage(this.mPages.First.Value);
			}

			base.OnLoad(e);

            if (GlassForm.Instance.Visible)
                Owner = GlassForm.Instance;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			// The designer sets KeyPreview, so these keys reach the form even when a child control
			// has focus.
			switch (e.KeyCode)
			{
				case Keys.Escape:
					this.CancelWizard();
					break;
				// Backspace goes back only when focus is outside text and combo boxes, so deleting
				// characters still works.
				case Keys.Back:
					bool isTextBox = false;

					if (this.FocusedControl is TextBoxBase || this.FocusedControl is ComboBox)
					{
						isTextBox = true;
					}

					if (this.ButtonPrevious.Visible && !isTextBox)
					{
						this.PagePrevious();
					}
					break;
				case Keys.Space:
					// Next comes before Finish when both are visible and enabled.
					if (!(this.FocusedControl is TextBoxBase || this.FocusedControl is CCLinkControl))
					{
						if (this.ButtonNext.Visible && this.ButtonNext.Enabled)
						{
							this.PageNext();
						}
						else if (this.ButtonFinish.Visible && this.ButtonFinish.Enabled)
						{
							this.PageFinish();
						}
					}
					break;
				case Keys.Enter:
					// Enter first moves focus to the next tab stop (forward, into nested
					// containers, with no wrap). The page advances or finishes only when no next
					// control exists, for example when focus is in the last field. A CCLinkControl
					// handles Enter itself.
					if (this.FocusedControl is TextBoxBase)
					{
						if (!this.SelectNextControl(this.FocusedControl, true, true, true, false))
						{
							if (this.ButtonNext.Visible && this.ButtonNext.Enabled)
							{
								this.PageNext();
							}
							else if (this.ButtonFinish.Visible && this.ButtonFinish.Enabled)
							{
								this.PageFinish();
							}
						}
					}
					else if (!(this.FocusedControl is CCLinkControl))
					{
						if (!this.SelectNextControl(this.FocusedControl, true, true, true, false))
						{
							if (this.ButtonNext.Visible && this.ButtonNext.Enabled)
							{
								this.PageNext();
							}
							else if (this.ButtonFinish.Visible && this.ButtonFinish.Enabled)
							{
								this.PageFinish();
							}
						}
					}
					break;
			}
		}

		#endregion gestore eventi

		#region funzioni

		private Control FocusedControl
		{
			get { return this.FocusedControlLT(this.ActiveControl); }
		}

		/// <summary>
		/// Walks down through nested container controls to the innermost active one. For a focused
		/// text box on a page, it returns the text box, not the page. A null start gives null.
		/// </summary>
		private Control FocusedControlLT(Control cont)
		{
			IContainerControl Container = cont as IContainerControl;

			if (Container != null)
			{
				return this.FocusedControlLT(Container.ActiveControl);
			}
			else
			{
				return cont;
			}
		}

		#endregion funzioni

		#region proprietà

		public LinkedListNode<WizardPageBase> PageCurrent
		{
			get { return this.mPageCurrent; }
			set
			{
				LinkedListNode<WizardPageBase> oldPage = this.mPageCurrent;

				// The finally block always resumes layout, even if a page's show or hide code
				// throws.
				try
				{
					this.ContentPanel.SuspendLayout();

					if (oldPage != null)
					{
						oldPage.Value.HidePage();
					}

					this.mPageCurrent = value;

					if (this.mPageCurrent != null)
					{
						this.mPosition = this.mPageCurrent.Value.Index;
						// Back and Next are shown again before the page shows, so a page can still
						// hide them; the first page then loses Back and the last one Next below.
						mBackButton.Visible = true;
						mNextButton.Visible = true;
						this.mPageCurrent.Value.ShowPage();
					}

					// These checks run after ShowPage, so they override the page at the ends of
					// the list. A wizard with one page shows neither Back nor Next.
					if (this.PageCurrent != null && this.PageCurrent.Equals(this.Pages.First))
					{
						mBackButton.Visible = false;
					}

					if (this.PageCurrent != null && this.PageCurrent.Equals(this.Pages.Last))
					{
						mNextButton.Visible = false;
					}
				}
				finally
				{
					this.ContentPanel.ResumeLayout(true);
				}
			}
		}

		/// <summary>
		/// Simula la pressione del bottone "next"
		/// </summary>
		public void PageNext()
		{
			this.OnPageNext();
		}

		/// <summary>
		/// Simula la pressione del bottone "finish"
		/// </summary>
		public void PageFinish()
		{
			this.OnPageFinish();
		}

		/// <summary>
		/// Simula la pressione del bottone "previous"
		/// </summary>
		public void PagePrevious()
		{
			this.OnPagePrevious();
		}

		/// <summary>
		/// Simula la pressione del bottone "finish" se è visibile
		/// </summary>
		public void FinishWizard()
		{
			if (this.IsFinish)
			{
				this.OnPageFinish();
			}
		}

		/// <summary>
		/// Simula la pressione del bottone "cancel"
		/// </summary>
		public void CancelWizard()
		{
			this.OnPageCancel();
		}

		private void OnBackClick(object sender, EventArgs e)
		{
			this.OnPagePrevious();
		}

		private void OnNextClick(object sender, EventArgs e)
		{
			this.OnPageNext();
		}

		private void OnFinishClick(object sender, EventArgs e)
		{			
			this.OnPageFinish();
		}

		private void OnCancelClick(object sender, EventArgs e)
		{
			this.OnPageCancel();
		}

		public void SetFinish(bool value)
		{
			mFinishButton.Visible = value;
		}

		public void SetFinishEnabled(bool value)
		{
			mFinishButton.Enabled = value;
		}

		#endregion proprietà

		#region controlli

		[Browsable(false)]
		public Panel ContentPanel
		{
			get { return this.mContentPanel; }
		}

		[Browsable(false)]
		public Button ButtonPrevious
		{
			get { return this.mBackButton; }
		}

		[Browsable(false)]
		public Button ButtonNext
		{
			get{ return this.mNextButton; }
		}

		[Browsable(false)]
		public Button ButtonFinish
		{
			get { return this.mFinishButton; }
		}

		public Button ButtonCancel
		{
			get { return this.mCancelButton; }
		}

		#endregion controlli

		#region funzioni virtuali

		protected virtual void PagesInitialize()
		{
			// The wait cursor shows while each page runs Initialize, which attaches the page to
			// ContentPanel.
			this.UseWaitCursor = true;

			foreach (WizardPageBase page in this.mPages)
			{
				page.Initialize();
			}

			this.UseWaitCursor = false;
		}

		public virtual void ChangeLanguage(IResourceManager rm)
		{
			// The lookup keys are the default designer texts, with & marking the access key.
			this.mCancelButton.Text = rm.GetString("Cancel");
			this.mFinishButton.Text = rm.GetString("&Finish");
			this.mNextButton.Text = rm.GetString("&Next");
			this.mBackButton.Text = rm.GetString("&Back");
		}

		#endregion funzioni virtuali		

		#region gestione pagine wizard

		protected virtual void OnPageNext()
		{
			// On the last page there is no Next node, so this does nothing.
			if (this.PageCurrent.Next != null)
			{
				this.PageCurrent = this.PageCurrent.Next;
			}
		}

		protected virtual void OnPagePrevious()
		{
			if (this.PageCurrent.Previous != null)
			{
				this.PageCurrent = this.PageCurrent.Previous;
			}
		}

		protected virtual void OnPageFinish()
		{
			// DialogResult is set before Close so that the caller of ShowDialog sees OK.
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		protected virtual void OnPageCancel()
		{
			// Setting DialogResult to Cancel before Close lets the caller tell a cancel from a
			// finish.
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		#endregion gestione pagine wizard

		#region Dispose

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mContentPanel = new System.Windows.Forms.Panel();
			this.mBackButton = new System.Windows.Forms.Button();
			this.mNextButton = new System.Windows.Forms.Button();
			this.mFinishButton = new System.Windows.Forms.Button();
			this.mCancelButton = new System.Windows.Forms.Button();
			this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			this.mButtonsFLP = new System.Windows.Forms.FlowLayoutPanel();
			this.mSeparatorPanel = new System.Windows.Forms.Panel();
			this.mTableLayoutPanel.SuspendLayout();
			this.mButtonsFLP.SuspendLayout();
			this.SuspendLayout();
			// 
			// mContentPanel
			// 
			this.mContentPanel.AutoSize = true;
			this.mContentPanel.BackColor = System.Drawing.Color.White;
			this.mContentPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mContentPanel.Location = new System.Drawing.Point(0, 0);
			this.mContentPanel.Margin = new System.Windows.Forms.Padding(0);
			this.mContentPanel.Name = "mContentPanel";
			this.mContentPanel.Size = new System.Drawing.Size(494, 342);
			this.mContentPanel.TabIndex = 0;
			// 
			// mBackButton
			// 
			this.mBackButton.AutoSize = true;
			this.mBackButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mBackButton.Location = new System.Drawing.Point(173, 3);
			this.mBackButton.MinimumSize = new System.Drawing.Size(75, 23);
			this.mBackButton.Name = "mBackButton";
			this.mBackButton.Size = new System.Drawing.Size(75, 23);
			this.mBackButton.TabIndex = 3;
			this.mBackButton.Text = "&Back";
			this.mBackButton.UseVisualStyleBackColor = true;
			this.mBackButton.Click += new System.EventHandler(this.OnBackClick);
			// 
			// mNextButton
			// 
			this.mNextButton.AutoSize = true;
			this.mNextButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mNextButton.Location = new System.Drawing.Point(254, 3);
			this.mNextButton.MinimumSize = new System.Drawing.Size(75, 23);
			this.mNextButton.Name = "mNextButton";
			this.mNextButton.Size = new System.Drawing.Size(75, 23);
			this.mNextButton.TabIndex = 4;
			this.mNextButton.Text = "&Next";
			this.mNextButton.UseVisualStyleBackColor = true;
			this.mNextButton.Click += new System.EventHandler(this.OnNextClick);
			// 
			// mFinishButton
			// 
			this.mFinishButton.AutoSize = true;
			this.mFinishButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mFinishButton.Location = new System.Drawing.Point(335, 3);
			this.mFinishButton.MinimumSize = new System.Drawing.Size(75, 23);
			this.mFinishButton.Name = "mFinishButton";
			this.mFinishButton.Size = new System.Drawing.Size(75, 23);
			this.mFinishButton.TabIndex = 5;
			this.mFinishButton.Text = "&Finish";
			this.mFinishButton.UseVisualStyleBackColor = true;
			this.mFinishButton.Click += new System.EventHandler(this.OnFinishClick);
			// 
			// mCancelButton
			// 
			this.mCancelButton.AutoSize = true;
			this.mCancelButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mCancelButton.Location = new System.Drawing.Point(416, 3);
			this.mCancelButton.MinimumSize = new System.Drawing.Size(75, 23);
			this.mCancelButton.Name = "mCancelButton";
			this.mCancelButton.Size = new System.Drawing.Size(75, 23);
			this.mCancelButton.TabIndex = 6;
			this.mCancelButton.Text = "Cancel";
			this.mCancelButton.UseVisualStyleBackColor = true;
			this.mCancelButton.Click += new System.EventHandler(this.OnCancelClick);
			// 
			// mTableLayoutPanel
			// 
			this.mTableLayoutPanel.AutoSize = true;
			this.mTableLayoutPanel.ColumnCount = 1;
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.Controls.Add(this.mButtonsFLP, 0, 2);
			this.mTableLayoutPanel.Controls.Add(this.mContentPanel, 0, 0);
			this.mTableLayoutPanel.Controls.Add(this.mSeparatorPanel, 0, 1);
			this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
			this.mTableLayoutPanel.Name = "mTableLayoutPanel";
			this.mTableLayoutPanel.RowCount = 3;
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mTableLayoutPanel.Size = new System.Drawing.Size(494, 372);
			this.mTableLayoutPanel.TabIndex = 3;
			// 
			// mButtonsFLP
			// 
			this.mButtonsFLP.AutoSize = true;
			this.mButtonsFLP.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mButtonsFLP.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonsFLP.Controls.Add(this.mCancelButton);
			this.mButtonsFLP.Controls.Add(this.mFinishButton);
			this.mButtonsFLP.Controls.Add(this.mNextButton);
			this.mButtonsFLP.Controls.Add(this.mBackButton);
			this.mButtonsFLP.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mButtonsFLP.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
			this.mButtonsFLP.Location = new System.Drawing.Point(0, 343);
			this.mButtonsFLP.Margin = new System.Windows.Forms.Padding(0);
			this.mButtonsFLP.Name = "mButtonsFLP";
			this.mButtonsFLP.Size = new System.Drawing.Size(494, 29);
			this.mButtonsFLP.TabIndex = 4;
			// 
			// mSeparatorPanel
			// 
			this.mSeparatorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.mSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark;
			this.mSeparatorPanel.Location = new System.Drawing.Point(0, 342);
			this.mSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
			this.mSeparatorPanel.MaximumSize = new System.Drawing.Size(0, 1);
			this.mSeparatorPanel.Name = "mSeparatorPanel";
			this.mSeparatorPanel.Size = new System.Drawing.Size(494, 1);
			this.mSeparatorPanel.TabIndex = 5;
			// 
			// WizardFormBase
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoSize = true;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(494, 372);
			this.Controls.Add(this.mTableLayoutPanel);
			this.DockAreas = ((WinFormsUI.Docking.DockAreas)((WinFormsUI.Docking.DockAreas.Float | WinFormsUI.Docking.DockAreas.Document)));
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WizardFormBase";
			this.ShowHint = WinFormsUI.Docking.DockState.Float;
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.TabText = "Wizard";
			this.Text = "Wizard";
			this.mTableLayoutPanel.ResumeLayout(false);
			this.mTableLayoutPanel.PerformLayout();
			this.mButtonsFLP.ResumeLayout(false);
			this.mButtonsFLP.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion Component Designer generated code

		#endregion Dispose
	}
}
