using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Controls.Wizard
{
	/// <summary>
	/// Base for one wizard step. It keeps its 1-based position, an id, and flags for which buttons
	/// it allows.
	/// </summary>
	public class WizardPageBase : UserControl, IWizardPage
	{
		private WizardFormBase mParent;
		
		// posizione nel wizard
		private int mIndex;

		// identificativo
		private string mId;

		private IContainer components;

		#region Dispose
		/// <summary> 
        /// Clean up any resources being used.
        /// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					this.mParent = null;
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}		

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// WizardPageBase
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoSize = true;
			this.BackColor = System.Drawing.Color.White;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Margin = new System.Windows.Forms.Padding(0);
			this.Name = "WizardPageBase";
			this.Size = new System.Drawing.Size(500, 400);
			this.ResumeLayout(false);
		}

		#endregion Component Designer generated code
		
		#endregion Dispose		
 
		#region properties		

		/// <summary>
		/// Indice della pagina nel wizard
		/// </summary>
		public int Index
		{
			get { return this.mIndex; }
			set { this.mIndex = value; }
		}

		/// <summary>
		/// Identificativo della pagina
		/// </summary>
		public string Id
		{
			get { return this.mId; }
		}		

		/// <summary>
		/// Riferimento al wizard che la contiene è gestisce la sua navigazione
		/// </summary>
		protected WizardFormBase WizardControl
		{
			get { return this.mParent; }
		}

		/// <summary>
		/// Titolo della pagina
		/// </summary>
		public virtual string PageTitle
		{
			get { return string.Empty; }
		}

        /// <summary>
        /// Cancel starts enabled and visible. The other button flags start false.
        /// </summary>
        bool mCancelEnable = true;
        bool mCancelVisible = true;
		#endregion properties
				
		#region constructor/destructor

		/// <summary>
		/// The page starts hidden with Index -1 until PageAdd gives it a position.
		/// </summary>
		public WizardPageBase(WizardFormBase parent, string id)
		{
			InitializeComponent();
			this.mParent = parent;
			this.mId = id;

			// nasconde la pagina
			this.Visible = false;
			this.Index = -1;

			// stili per il rendering
			this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}

		public WizardPageBase(WizardFormBase parent)
			: this(parent, string.Empty)
		{
		}

		/// <summary>
		/// Leaves WizardControl null and Id empty.
		/// </summary>
		protected WizardPageBase()
			: this(null, string.Empty)
		{
		}

		#endregion constructor/destructor

		#region virtual functions

		public virtual void Initialize()
		{
			// Requires a non-null parent. The page stays hidden after being added until ShowPage
			// runs.
			this.WizardControl.ContentPanel.Controls.Add(this);
		}

		#endregion virtual functions

		#region bottoni

		private bool mForwardEnable; // bottone next abilitato
		private bool mBackwardEnable; // bottone previous abilitato
		private bool mBackToMainPageEnable; // bottone per tornare alla pagina principale abilitato
		private bool mForwardVisible; // bottone next visibile
		private bool mBackwardVisible; // bottone previous visibile
		private bool mBackToMainPageVisible; // bottone per tornare alla pagina principale visibile
		private bool mIsTemporary;

		public bool ForwardEnable
		{
			get { return this.mForwardEnable; }
			protected set { this.mForwardEnable = value; }
		}

		public bool BackwardEnable
		{
			get { return this.mBackwardEnable; }
			protected set { this.mBackwardEnable = value; }
		}

		public bool BackToMainPageEnable
		{
			get { return this.mBackToMainPageEnable; }
			protected set { this.mBackToMainPageEnable = value; }
		}

        /// <summary>
        /// Unlike the other flags, this setter is public.
        /// </summary>
        public bool CancelEnable
		{
			get { return this.mCancelEnable; }
			set { this.mCancelEnable = value; }
		}

		public bool ForwardVisible
		{
			get { return this.mForwardVisible; }
			protected set { this.mForwardVisible = value; }
		}

		public bool BackwardVisible
		{
			get { return this.mBackwardVisible; }
			protected set { this.mBackwardVisible = value; }
		}

		public bool BackToMainPageVisible
		{
			get { return this.mBackToMainPageVisible; }
			protected set { this.mBackToMainPageVisible = value; }
		}

        public bool CancelVisible
		{
			get { return this.mCancelVisible; }
			protected set { this.mCancelVisible = value; }
		}

		public bool IsTemporary
		{
			get { return this.mIsTemporary; }
			protected set { this.mIsTemporary = value; }
		}

		#endregion bottoni

		#region chiamate alla visiblità pagina

		/// <summary>
		/// Mostra la pagina
		/// </summary>
		public void ShowPage()
		{
			// Visible is set before OnShowPage, so overrides already see the page as shown.
			// HidePage hides the page before calling OnHidePage.
			this.Visible = true;
			this.OnShowPage();
		}

		/// <summary>
		/// Nasconde la pagina
		/// </summary>
		public void HidePage()
		{
			this.Visible = false;
			this.OnHidePage();
		}

		/// <summary>
		/// Pagina mostrata per prima
		/// </summary>
		protected virtual void OnShowPage(){}


		/// <summary>
		/// Pagina nascosta per prima
		/// </summary>
		protected virtual void OnHidePage(){}

		/// <summary>
		/// Explicit interface member that forwards to Control.Visible.
		/// </summary>
		bool IWizardPage.Visible
		{
			// prende il valore dalla proprietà Visible del controllo
			get { return this.Visible; }
			// imposta il valore alla proprietà Visible del controllo
			set { this.Visible = value; }
		}

		#endregion chiamate alla visiblità pagina
	}
}
