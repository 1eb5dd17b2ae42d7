using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Text;
using WinFormsUI.Docking;
using Studio.Infrastructure;
using Studio.Data.Facade;
using System.Resources;
using System.Reflection;
using System.Globalization;
using System.IO;
using System.Drawing;

using Studio.View.Module.Systems;
using Studio.Registry;
using Studio.Forms.StartPage;
using Melrovex.Globalization;
using Melrovex.Common;

using Studio.View.Module.Security;


using Studio.Init;
using Studio.Logger;
using System.ComponentModel;
using Studio.View.Library;
using CommonsLib.SclMngWrapper;

namespace Studio.Forms.Main
{
	public sealed class MainForm : Form,
	                               IMainFormView
	{
        /// <summary>
        /// The nested class's static field is built the first time Instance is read, so the form is
        /// created once, on the thread that first reads it.
        /// </summary>
        public static MainForm Instance { get { return SingletonCreator.Instance; } }
		/// <summary>
		/// Holds the Cancel value last reported by the presenter's CancelStatusWhileMainFormClosing
		/// event.
		/// </summary>
		private bool mCancelStatusWhileMainFormClosing = false;
        private readonly MainFormPresenter mPresenter = null;
		private CloseButtonManager mCloseButtonManager = null;
		/// <summary>
		/// Starts true, so the UI stays locked until LockInterface is set to false; volatile
		/// because the setter can run off the UI thread.
		/// </summary>
		private volatile bool mLockInterface = true;
		/// <summary>
		/// Owned by this form: replaced and disposed on each PrepareBackgroundImage and shown as
		/// the dock panel background.
		/// </summary>
		private Bitmap mBackBmp = null;
	    
		#region singleton
		internal class SingletonCreator
		{
			/// <summary>
			/// An explicit static constructor makes the Instance field initialize lazily, on first
			/// use of SingletonCreator.
			/// </summary>
			static SingletonCreator() { }
			internal static readonly MainForm Instance = new MainForm();
		}
		/// <summary>
		/// Controls must exist before the presenter receives this form, and mCloseButtonManager
		/// must be set before LockInterface changes, because that setter uses it without a null
		/// check.
		/// </summary>
		private MainForm()
		{
			InitializeComponentEx();
            
            mPresenter = new MainFormPresenter(this);
            
            mCloseButtonManager = new CloseButtonManager(this); 
 
			this.mDockPanel.ChangeLanguage(Studio.Registry.Settings.Instance.Language);
			
			mPresenter.CancelStatusWhileMainFormClosing += this.OnCancelStatusWhileMainFormClosing; 
		}

		/// <summary>
		/// Hides the two View separators and binds the About and Exit items to the commands of
		/// those names.
		/// </summary>
		private void InitializeComponentEx()
		{
			lock (this)
			{
				InitializeComponent();

                this.mShowTSS1.Available = false;
                this.mShowTSS2.Available = false;            
                                                
                CommandManager.GetCommand("DialogAboutShow").InvokerAdd(this.mAboutTSMI);   
                CommandManager.GetCommand("Exit").InvokerAdd(this.mExitTSMI);										
			}
		}

		#endregion

		#region OnCancelStatusWhileMainFormClosing

		internal bool CancelStatusMainFormClosing
		{
			get { return mCancelStatusWhileMainFormClosing; }
		}

		private void OnCancelStatusWhileMainFormClosing(object sender, CancelEventArgs e)
		{
			mCancelStatusWhileMainFormClosing = e.Cancel;
		}

		#endregion

		#region PrepareBackgroundImage

		private void PrepareBackgroundImage()
		{
			if (mBackBmp != null) mBackBmp.Dispose();
			
			// Read once so the chosen bitmap, text and colour all reflect the same lock state.
			bool isLocked = this.LockInterface; 
			mBackBmp = new Bitmap(isLocked ? Properties.Resources.BackgroundLogoRed : Properties.Resources.BackgroundLogoGray);

			using (var g = Graphics.FromImage(mBackBmp))
			{
             	// Loading takes precedence over Closing; if there is no presenter yet, the text
             	// stays Locked.
             	string text = LanguageResources.GetString("Locked");  // the default

                 if (mPresenter != null)
                 {
					 if (mPresenter.Initializing || !mPresenter.DataFacade.IsInitialized)
                     {
                         text = LanguageResources.GetString("Loading");
                     }
                     else if (mPresenter.IsClosing)
                     {
                         text = LanguageResources.GetString("Closing");
                     }
                 }
                
				var msg = isLocked ? string.Format("{0}. {1}...", text, LanguageResources.GetString("PleaseWait")) : 
										string.Format("{0}", VersionInfo.AssemblyCopyright);
				var tff = TextFormatFlags.Bottom | TextFormatFlags.Right | TextFormatFlags.NoPrefix;
				// The rectangle is 20 px shorter than the bitmap, so the bottom-right aligned text
				// sits 20 px above the bottom edge.
				var rect = new Rectangle(0, 0, mBackBmp.Width, mBackBmp.Height - 20);    
				var clr = isLocked ? Color.FromArgb(204, 0, 41) : Color.LightGray;
				var clr2 = Color.White;
				using (var f = new Font("Verdana", 9.25f, FontStyle.Italic))
					TextRenderer.DrawText(g, msg, f, rect, clr, clr2, tff);
			}
		}

		#endregion

		#region LockInterface

		public bool LockInterface
		{
			get { return mLockInterface; }
			// Acts only on a real change: toggles the close button and redraws, using the
			// synchronous Invoke when called from another thread.
			set
			{
				if (mLockInterface != value)
				{
					mLockInterface = value;

                    mCloseButtonManager.Enable = !value;
                       
					if (InvokeRequired)
					{
						this.Invoke(new MethodInvoker(this.Update));
					}
					else
					{    
						this.Update();
					}
				}
			}
		}

		#endregion

		#region Update

		/// <summary>
		/// Hides Form.Update to rebuild the background and enable or disable the menu and dock
		/// panel from the lock flag, then reapply the language.
		/// </summary>
		public new void Update()
		{
			try
            {
				PrepareBackgroundImage();
                this.mMainMenuStrip.Enabled = !mLockInterface;
				this.mDockPanel.BackgroundImage = mBackBmp;
				this.mDockPanel.Enabled = !mLockInterface;
				this.mDockPanel.Refresh();
				this.mDockPanel.ChangeLanguage(Studio.Registry.Settings.Instance.Language);
			}
			finally
			{
				// Runs even if the rebuild throws; DoEvents processes queued messages so the new
				// state paints at once, which also lets other handlers run inside this call.
				base.Update();
				Application.DoEvents();
			}
		}
        
		#endregion

		#region OnShown

		protected override void OnShown(EventArgs e)
		{
		    try
		    {
		        // BeginInvoke queues Initialize to run after this handler returns, so the locked
		        // background is painted first by the Update below.
		        this.BeginInvoke(new MethodInvoker(mPresenter.Initialize));

				this.Update();
				
		    }
            finally
            {
                base.OnShown(e); 
                // The main form is swapped only while the application controller is not closing.
                if (!this.mPresenter.ApplicationController.Closing)
                {
                    ServicesManager.Get<IApplicationController>().SwapMainForm();
                }
            }
		}
		#endregion

		#region OnLoad

		protected override void OnLoad(EventArgs e)
		{
			try
			{
				// Start runs before base.OnLoad raises the Load event to subscribers.
				mPresenter.Start();
			}
			finally
			{
				base.OnLoad(e);
			}
		}

		#endregion

		#region OnClosing

		protected override void OnClosing(CancelEventArgs e)
		{
			// While locked, closing is cancelled and base.OnClosing is skipped, so Closing
			// subscribers are not raised.
			if (this.LockInterface) 
			{
				e.Cancel = true;
				return;
			}

			try
			{
				// Shutdown receives e and may set Cancel itself; its exceptions are logged and the
				// Closing event is still raised.
				mPresenter.Shutdown(e);
			}
			catch (Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
			}
			finally
			{
				base.OnClosing(e);
			}
		}

		#endregion
		
		#region OnKeyDown

		/// <summary>
		/// KeyPreview is set in InitializeComponent, so these shortcuts reach the form before the
		/// focused control.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			try
			{
				bool ctrlDown = ((e.Modifiers & Keys.Control) == Keys.Control);
				bool shiftDown = ((e.Modifiers & Keys.Shift) == Keys.Shift);

				switch (e.KeyCode)
				{
					case Keys.F4:
						if (ctrlDown)
						{
							mPresenter.CloseActiveDocument();
						}
						break;
                    case Keys.Tab:
						if (ctrlDown)
						{
							// Shift selects the direction: Ctrl+Tab passes false, Ctrl+Shift+Tab
							// passes true.
							mPresenter.SwichToPanel(shiftDown);
						}
						break;
                    case Keys.F1:
                        CommandManager.GetCommand("DialogAboutShow").Execute();
                        break;
                    case Keys.F11:
                        this.mPresenter.SwitchFullScreen();
                        break;
				}
			}
			catch (Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
			}
			finally
			{
				base.OnKeyDown(e);
			}
		}

		#endregion
		
		#region OnSizeChanged

		protected override void OnSizeChanged(EventArgs e)
		{
			try
			{
				// SizeChanged can fire while InitializeComponent sets ClientSize, before
				// mPresenter is assigned.
				if (mPresenter != null)
				{
					mPresenter.OnViewInstanceSizeChanged();
				}
			}
			catch (Exception)
			{
				// don't log it, because this may happen, for example,
				// in a test environment that does not initialize
				// everything properly.
			}
			finally
			{
				base.OnSizeChanged(e);
			}
		}
		
		#endregion

		#region Handle

        /// <summary>
        /// Hides Form.Handle so every caller goes through GetHandle.
        /// </summary>
        public new IntPtr Handle
        {
            get { return this.GetHandle(); }
        }


	    /// <summary>
	    /// Returns zero once the form is disposing or disposed; from another thread it re-runs
	    /// itself on the UI thread through Invoke, and returns zero if that call fails.
	    /// </summary>
	    public IntPtr GetHandle()
		{
		    if (this.IsDisposed || this.Disposing)
		    {
                return IntPtr.Zero;
		    }
		    try
            {
                if (this.InvokeRequired)
                {
                    return (IntPtr)this.Invoke(new HandleDelegate(GetHandle));
                }
            }
            catch (Exception)
		    {
                // this may occur during application shutdown, when
                // modal dialogs are shown 
		        return IntPtr.Zero;
		    }
			return base.Handle;
		}

		private delegate IntPtr HandleDelegate();

		#endregion

        #region OnClosed

        /// <summary>
        /// Unsubscribes from the presenter, then deletes the converter temp folder recursively,
        /// ignoring any error.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            this.mPresenter.CancelStatusWhileMainFormClosing -= this.OnCancelStatusWhileMainFormClosing;
            try
	        {
                string sclMngPath = SclMngTransformer.GetSclMngConverterTempPath();
                if (Directory.Exists(sclMngPath))
                    Directory.Delete(sclMngPath, true);
	        }
            catch(Exception)
	        {}
            base.OnClosed(e);
        }

        #endregion

		#region IMainFormView Members

		/// <summary>
		/// These members forward one-to-one to the Form's own members.
		/// </summary>
		void IMainFormView.Close()
		{
			this.Close();
		}

        bool IMainFormView.Visible
        {
            get { return this.Visible; }
            set { this.Visible = value; }
        }

        bool IMainFormView.Disposing
        {
            get { return this.Disposing; }
        }

        bool IMainFormView.IsDisposed
        {
            get { return this.IsDisposed; }
        }


        FormWindowState IMainFormView.WindowState
        {
            get { return this.WindowState; }
            set { this.WindowState = value; }
        }

        Size IMainFormView.Size
        {
            get { return this.Size; }
            set { this.Size = value; }
        }

        Size IMainFormView.ClientSize
        {
            get { return this.ClientSize; }
            set { this.ClientSize = value; }
        }

        Point IMainFormView.Location
        {
            get { return this.Location; }
            set { this.Location = value; }
        }

        Point IMainFormView.DesktopLocation
        {
            get { return this.DesktopLocation; }
            set { this.DesktopLocation = value; }
        }

        Rectangle IMainFormView.RestoreBounds
        {
            get { return this.RestoreBounds; }
        }

        Rectangle IMainFormView.Bounds
        {
            get { return this.Bounds; }
            set { this.Bounds = value; }
        }

        Form[] IMainFormView.MdiChildren
        {
            get { return this.MdiChildren; }
        }

        FormBorderStyle IMainFormView.FormBorderStyle
        {
            get { return this.FormBorderStyle; }
            set { this.FormBorderStyle = value; }
        }

        bool IMainFormView.TopMost
        {
            get { return this.TopMost; }
            set { this.TopMost = value; }
        }

	    void IMainFormView.SuspendLayout()
	    {
            this.SuspendLayout();
	    }

        void IMainFormView.ResumeLayout(bool p)
	    {
            this.ResumeLayout(p);
	    }

        void IMainFormView.BringToFront()
	    {
            this.BringToFront();
	    }

       #region ChangeLanguage

       /// <summary>
       /// A null resource manager is ignored; the drivers get the culture only once the data facade
       /// is initialized.
       /// </summary>
       public void ChangeLanguage(IResourceManager rm)
       {
           if (rm == null)
               return;

           if (mPresenter != null && mPresenter.DataFacade.IsInitialized)
           {
               var culture = rm.GetString("culture");
               mPresenter.DataFacade.Drivers.SetUILanguage(culture);
           }
           			
	    	try
			{
				// The stored language comes from LanguageResources.Language, not from rm.
				Studio.Registry.Settings.Instance.Language = Melrovex.Globalization.LanguageResources.Language;
				this.mDockPanel.ChangeLanguage(Studio.Registry.Settings.Instance.Language);
			}
			finally
			{
				// Menu texts are updated even if saving the language or updating the dock panel
				// throws.
				this.mLanguageTSMI.Text = rm.GetString("&Language");

                //Browse language TSMI and set Checked to true for the Tag that is equal to current culture
                string culture = rm.GetString("culture");
                foreach (ToolStripMenuItem languageTsmi in this.mLanguageTSMI.DropDownItems)
			    {
			        // Equals is true only when the Tag is a string equal to the culture name, so
			        // at most the matching entries end up checked.
			        languageTsmi.Checked = culture.Equals(languageTsmi.Tag);
			    }
			    
				this.mLanguageTSMI.Image = Studio.Properties.Resources.Web;
				this.mLanguageTSMI.ImageTransparentColor = Color.Magenta;

				// The localized About text gets "..." appended, e.g. "About" becomes "About...".
				this.mAboutTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", rm.GetString("About"));
				this.mExitTSMI.Text = string.Format(CultureInfo.InvariantCulture, "{0}", rm.GetString("&Exit"));

			    this.mFileTSMI.Text = rm.GetString("&File");
			    this.mFileTSMI.ToolTipText = rm.GetString("File");
			    this.mToolsTSMI.Text = rm.GetString("&Tools");
			    this.mToolsTSMI.ToolTipText = rm.GetString("Tools");
			    this.mViewTSMI.Text = rm.GetString("&View");
			    this.mOptionsTSMI.Text = rm.GetString("&Options");
			    this.mHelpTSMI.Text = rm.GetString("&Help");
			}
       }
	   #endregion
    #endregion

		#region Dispose

		/// <summary>
		/// Disposes the designer components, then the presenter, and always calls base.Dispose.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && (this.components != null))
				{
					this.components.Dispose();
				}
				if (disposing && (mPresenter != null))
				{
					mPresenter.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		#endregion

		#region InitializeComponent

		/// <summary>
		/// Builds the layout: a four-row outer table whose 100% row holds the tool strip container,
		/// which holds the menu on top and a 33 px green bar above the dock panel; View, Options
		/// and Help start hidden.
		/// </summary>
		private void InitializeComponent()
		{
            this.mToolStripContainer = new System.Windows.Forms.ToolStripContainer();
            this.mTableLayoutPanelWithGreenBar = new System.Windows.Forms.TableLayoutPanel();
            this.greenBarPanel1 = new Studio.Forms.StartPage.GreenBarPanel();
            this.mDockPanel = new WinFormsUI.Docking.DockPanel();
            this.mMainMenuStrip = new System.Windows.Forms.MenuStrip();
            this.mStartPageTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mExitTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mExitTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mToolsTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mPanelOptionsTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mPrintOptionsTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mViewTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mShowTSS1 = new System.Windows.Forms.ToolStripSeparator();
            this.mShowTSS2 = new System.Windows.Forms.ToolStripSeparator();
            this.mOptionsTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mLanguageTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mOptionsSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.mHelpTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mAboutTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mShortcutsTSMI = new System.Windows.Forms.ToolStripSeparator();
            this.mOthersTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mToolStripContainer.ContentPanel.SuspendLayout();
            this.mToolStripContainer.TopToolStripPanel.SuspendLayout();
            this.mToolStripContainer.SuspendLayout();
            this.mTableLayoutPanelWithGreenBar.SuspendLayout();
            this.mMainMenuStrip.SuspendLayout();
            this.mTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mToolStripContainer
            // 
            this.mToolStripContainer.BottomToolStripPanelVisible = false;
            // 
            // mToolStripContainer.ContentPanel
            // 
            this.mToolStripContainer.ContentPanel.Controls.Add(this.mTableLayoutPanelWithGreenBar);
            this.mToolStripContainer.ContentPanel.Size = new System.Drawing.Size(784, 529);
            this.mToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mToolStripContainer.LeftToolStripPanelVisible = false;
            this.mToolStripContainer.Location = new System.Drawing.Point(0, 0);
            this.mToolStripContainer.Margin = new System.Windows.Forms.Padding(0);
            this.mToolStripContainer.Name = "mToolStripContainer";
            this.mToolStripContainer.RightToolStripPanelVisible = false;
            this.mToolStripContainer.Size = new System.Drawing.Size(784, 562);
            this.mToolStripContainer.TabIndex = 0;
            this.mToolStripContainer.Text = "mToolStripContainer";
            // 
            // mToolStripContainer.TopToolStripPanel
            // 
            this.mToolStripContainer.TopToolStripPanel.Controls.Add(this.mMainMenuStrip);
            // 
            // mTableLayoutPanelWithGreenBar
            // 
            this.mTableLayoutPanelWithGreenBar.AutoSize = true;
            this.mTableLayoutPanelWithGreenBar.ColumnCount = 1;
            this.mTableLayoutPanelWithGreenBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanelWithGreenBar.Controls.Add(this.greenBarPanel1, 0, 0);
            this.mTableLayoutPanelWithGreenBar.Controls.Add(this.mDockPanel, 0, 1);
            this.mTableLayoutPanelWithGreenBar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanelWithGreenBar.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanelWithGreenBar.Margin = new System.Windows.Forms.Padding(0);
            this.mTableLayoutPanelWithGreenBar.Name = "mTableLayoutPanelWithGreenBar";
            this.mTableLayoutPanelWithGreenBar.RowCount = 2;
            this.mTableLayoutPanelWithGreenBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33F));
            this.mTableLayoutPanelWithGreenBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanelWithGreenBar.Size = new System.Drawing.Size(784, 529);
            this.mTableLayoutPanelWithGreenBar.TabIndex = 3;
            // 
            // greenBarPanel1
            // 
            this.greenBarPanel1.AutoSize = true;
            this.greenBarPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.greenBarPanel1.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.greenBarPanel1.Location = new System.Drawing.Point(0, 0);
            this.greenBarPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.greenBarPanel1.Name = "greenBarPanel1";
            this.greenBarPanel1.Size = new System.Drawing.Size(784, 33);
            this.greenBarPanel1.TabIndex = 0;
            // 
            // mDockPanel
            // 
            this.mDockPanel.ActiveAutoHideContent = null;
            this.mDockPanel.BackColor = System.Drawing.Color.White;
            this.mDockPanel.BackgroundImage = global::Studio.Properties.Resources.BackgroundLogoRed;
            this.mDockPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.mDockPanel.DefaultFloatWindowSize = new System.Drawing.Size(400, 300);
            this.mDockPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDockPanel.DockLeftPortion = 200D;
            this.mDockPanel.DocumentStyle = WinFormsUI.Docking.DocumentStyle.DockingWindow;
            this.mDockPanel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDockPanel.Location = new System.Drawing.Point(0, 33);
            this.mDockPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mDockPanel.Name = "mDockPanel";
            this.mDockPanel.Size = new System.Drawing.Size(784, 496);
            this.mDockPanel.TabIndex = 1;
            // 
            // mMainMenuStrip
            // 
            this.mMainMenuStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.mMainMenuStrip.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mMainMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mStartPageTSS,
            this.mFileTSMI,
            this.mToolsTSMI,
            this.mPanelOptionsTSS,
            this.mPrintOptionsTSS,
            this.mViewTSMI,
            this.mOptionsTSMI,
            this.mHelpTSMI,
            this.mShortcutsTSMI,
            this.mOthersTSS});
            this.mMainMenuStrip.Location = new System.Drawing.Point(0, 0);
            this.mMainMenuStrip.MinimumSize = new System.Drawing.Size(0, 33);
            this.mMainMenuStrip.Name = "mMainMenuStrip";
            this.mMainMenuStrip.ShowItemToolTips = true;
            this.mMainMenuStrip.Size = new System.Drawing.Size(784, 33);
            this.mMainMenuStrip.TabIndex = 1;
            this.mMainMenuStrip.Text = "Main Menu";
            // 
            // mStartPageTSS
            // 
            this.mStartPageTSS.Name = "mStartPageTSS";
            this.mStartPageTSS.Size = new System.Drawing.Size(6, 29);
            this.mStartPageTSS.Visible = false;
            // 
            // mFileTSMI
            // 
            this.mFileTSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mExitTSS,
            this.mExitTSMI});
            this.mFileTSMI.Image = global::Studio.Properties.Resources.document_16x16;
            this.mFileTSMI.Name = "mFileTSMI";
            this.mFileTSMI.Size = new System.Drawing.Size(51, 29);
            this.mFileTSMI.Text = "&File";
            // 
            // mExitTSS
            // 
            this.mExitTSS.Name = "mExitTSS";
            this.mExitTSS.Size = new System.Drawing.Size(89, 6);
            // 
            // mExitTSMI
            // 
            this.mExitTSMI.Name = "mExitTSMI";
            this.mExitTSMI.Size = new System.Drawing.Size(92, 22);
            this.mExitTSMI.Text = "&Exit";
            // 
            // mToolsTSMI
            // 
            this.mToolsTSMI.Image = global::Studio.Properties.Resources.SEShape_Tools_16x16;
            this.mToolsTSMI.Name = "mToolsTSMI";
            this.mToolsTSMI.Size = new System.Drawing.Size(60, 29);
            this.mToolsTSMI.Text = "&Tools";
            // 
            // mPanelOptionsTSS
            // 
            this.mPanelOptionsTSS.Name = "mPanelOptionsTSS";
            this.mPanelOptionsTSS.Size = new System.Drawing.Size(6, 29);
            // 
            // mPrintOptionsTSS
            // 
            this.mPrintOptionsTSS.Name = "mPrintOptionsTSS";
            this.mPrintOptionsTSS.Size = new System.Drawing.Size(6, 29);
            // 
            // mViewTSMI
            // 
            this.mViewTSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mShowTSS1,
            this.mShowTSS2});
            this.mViewTSMI.Name = "mViewTSMI";
            this.mViewTSMI.Size = new System.Drawing.Size(41, 29);
            this.mViewTSMI.Text = "&View";
            this.mViewTSMI.Visible = false;
            // 
            // mShowTSS1
            // 
            this.mShowTSS1.Name = "mShowTSS1";
            this.mShowTSS1.Size = new System.Drawing.Size(57, 6);
            // 
            // mShowTSS2
            // 
            this.mShowTSS2.Name = "mShowTSS2";
            this.mShowTSS2.Size = new System.Drawing.Size(57, 6);
            // 
            // mOptionsTSMI
            // 
            this.mOptionsTSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mLanguageTSMI,
            this.mOptionsSeparator});
            this.mOptionsTSMI.Name = "mOptionsTSMI";
            this.mOptionsTSMI.Size = new System.Drawing.Size(56, 29);
            this.mOptionsTSMI.Text = "&Options";
            this.mOptionsTSMI.Visible = false;
            // 
            // mLanguageTSMI
            // 
            this.mLanguageTSMI.Image = global::Studio.Properties.Resources.Web;
            this.mLanguageTSMI.Name = "mLanguageTSMI";
            this.mLanguageTSMI.Size = new System.Drawing.Size(121, 22);
            this.mLanguageTSMI.Text = "Language";
            // 
            // mOptionsSeparator
            // 
            this.mOptionsSeparator.Name = "mOptionsSeparator";
            this.mOptionsSeparator.Size = new System.Drawing.Size(118, 6);
            // 
            // mHelpTSMI
            // 
            this.mHelpTSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mAboutTSMI});
            this.mHelpTSMI.Name = "mHelpTSMI";
            this.mHelpTSMI.Size = new System.Drawing.Size(40, 29);
            this.mHelpTSMI.Text = "&Help";
            this.mHelpTSMI.Visible = false;
            // 
            // mAboutTSMI
            // 
            this.mAboutTSMI.Image = global::Studio.Properties.Resources.Help;
            this.mAboutTSMI.Name = "mAboutTSMI";
            this.mAboutTSMI.Size = new System.Drawing.Size(115, 22);
            this.mAboutTSMI.Text = "About...";
            // 
            // mShortcutsTSMI
            // 
            this.mShortcutsTSMI.Name = "mShortcutsTSMI";
            this.mShortcutsTSMI.Size = new System.Drawing.Size(6, 29);
            this.mShortcutsTSMI.Visible = false;
            // 
            // mOthersTSS
            // 
            this.mOthersTSS.Name = "mOthersTSS";
            this.mOthersTSS.Size = new System.Drawing.Size(6, 29);
            this.mOthersTSS.Visible = false;
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 1;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Controls.Add(this.mToolStripContainer, 0, 2);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 4;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.Size = new System.Drawing.Size(784, 562);
            this.mTableLayoutPanel.TabIndex = 1;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 562);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Icon = global::Studio.Properties.Resources.studioIcon;
            this.KeyPreview = true;
            this.MainMenuStrip = this.mMainMenuStrip;
            this.MinimumSize = new System.Drawing.Size(800, 600);
            this.Name = "MainForm";
            this.Text = "Tortenor Studio";
            this.mToolStripContainer.ContentPanel.ResumeLayout(false);
            this.mToolStripContainer.ContentPanel.PerformLayout();
            this.mToolStripContainer.TopToolStripPanel.ResumeLayout(false);
            this.mToolStripContainer.TopToolStripPanel.PerformLayout();
            this.mToolStripContainer.ResumeLayout(false);
            this.mToolStripContainer.PerformLayout();
            this.mTableLayoutPanelWithGreenBar.ResumeLayout(false);
            this.mTableLayoutPanelWithGreenBar.PerformLayout();
            this.mMainMenuStrip.ResumeLayout(false);
            this.mMainMenuStrip.PerformLayout();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
		
		#region Properties

		/// <summary>
		/// Exposes the docking panel, menu and outer layout to code outside this form.
		/// </summary>
		public DockPanel DockingPanel
		{
			get { return mDockPanel; }
		}
		public MenuStrip MenuStrip
		{
			get { return mMainMenuStrip; }
		}
		public TableLayoutPanel LayoutPanel
		{
			get { return mTableLayoutPanel; }
		}
		#endregion
        #region variable

        private IContainer components;
        private ToolStripContainer mToolStripContainer;
        private MenuStrip mMainMenuStrip;
        private DockPanel mDockPanel;
        private ToolStripMenuItem mViewTSMI;
        private ToolStripMenuItem mOptionsTSMI;
        private ToolStripMenuItem mHelpTSMI;
        private ToolStripSeparator mShowTSS1;
        private ToolStripSeparator mShowTSS2;
        private ToolStripMenuItem mLanguageTSMI;
        private ToolStripSeparator mOptionsSeparator;
        private ToolStripMenuItem mAboutTSMI;
        private ToolStripSeparator mShortcutsTSMI;
        private ToolStripSeparator mOthersTSS;
        private TableLayoutPanel mTableLayoutPanelWithGreenBar;
        private ToolStripSeparator mStartPageTSS;
        private ToolStripSeparator mPanelOptionsTSS;
        private ToolStripSeparator mPrintOptionsTSS;
        private ToolStripMenuItem mToolsTSMI;
        private GreenBarPanel greenBarPanel1;
        private TableLayoutPanel mTableLayoutPanel;
        private ToolStripMenuItem mFileTSMI;
        private ToolStripSeparator mExitTSS;
        private ToolStripMenuItem mExitTSMI;

        #endregion
	}
}
