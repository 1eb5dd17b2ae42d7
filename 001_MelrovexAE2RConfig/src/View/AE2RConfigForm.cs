using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

using Melrovex.AE2RConfig.Model;
using Melrovex.AE2RConfig.Toolbox;

namespace Melrovex.AE2RConfig.View
{
    /// <summary>
    /// Main window: opens an AE2R ini file (menu, recent files, drag and drop or the view's Browse
    /// button), shows its connections in the settings view and saves it under another name.
    /// </summary>
    public class AE2RConfigForm : Form
    {
        #region Fields

        private readonly MRUManager mMRUManager;
        private IniFileManager mIniManager;
        private SettingsView mSettingsView;
        private MenuStrip mMenuStrip;
        private ToolStripMenuItem mFileMenuItem;
        private ToolStripMenuItem mOpenMenuItem;
        private ToolStripMenuItem mSaveAsMenuItem;
        private ToolStripMenuItem mRecentFilesMenuItem;
        private ToolStripMenuItem mExitMenuItem;
        private ToolStripMenuItem mHelpMenuItem;
        private ToolStripMenuItem mAboutMenuItem;

        #endregion Fields

        #region Constructor

        public AE2RConfigForm()
        {
            this.InitializeComponent();

            this.mMRUManager = new MRUManager();
            this.mMRUManager.Load();
            this.UpdateRecentFilesMenu();
        }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// The open ini file; null until a file is loaded.
        /// </summary>
        public IniFileManager IniManager
        {
            get
            {
                return this.mIniManager;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Loads the ini file and shows its connections; a null path asks for the file first. The
        /// file goes to the top of the recent files.
        /// </summary>
        public void LoadIniFile(string path)
        {
            if (null == path)
            {
                using (OpenFileDialog dialog = new OpenFileDialog())
                {
                    dialog.Filter = "INI files (*.ini)|*.ini|All files (*.*)|*.*";
                    if (DialogResult.OK != dialog.ShowDialog(this))
                    {
                        return;
                    }
                    path = dialog.FileName;
                }
            }

            IniFileManager iniManager;
            try
            {
                iniManager = new IniFileManager(path);
            }
            catch (Exception ex)
            {
                MessageBox.Show(
                    this,
                    String.Format(CultureInfo.InvariantCulture, "Unable to open file “{0}”.\n{1}", path, ex.Message),
                    "Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                return;
            }

            this.mIniManager = iniManager;
            this.mSettingsView.Clear();
            if (iniManager.IsEthernetINIFile)
            {
                this.mSettingsView.SwitchEthernetMode();
            }
            else if (iniManager.IsSerialINIFile)
            {
                this.mSettingsView.SwitchSerialMode();
            }
            else
            {
                this.mSettingsView.SwitchModemMode();
            }

            foreach (ConnData conn in ConnData.Read(iniManager))
            {
                this.mSettingsView.AddConnData(conn.ConfigurationName, conn.EthAddress, conn.DevAddress, conn.BayAddress, conn.PassSet);
            }
            this.mSettingsView.IniFilePath = path;
            this.mSaveAsMenuItem.Enabled = true;

            this.mMRUManager.AddMRUItem(path);
            this.mMRUManager.Save();
            this.UpdateRecentFilesMenu();
        }

        private void SaveIniFileAs()
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.Filter = "INI files (*.ini)|*.ini|All files (*.*)|*.*";
                dialog.FileName = Path.GetFileName(this.mIniManager.IniFilePath);
                if (DialogResult.OK != dialog.ShowDialog(this))
                {
                    return;
                }

                try
                {
                    this.mIniManager.SaveSettings(dialog.FileName);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(
                        this,
                        String.Format(CultureInfo.InvariantCulture, "Unable to save file “{0}”.\n{1}", dialog.FileName, ex.Message),
                        "Error",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    return;
                }

                // Further changes go to the saved copy.
                this.LoadIniFile(dialog.FileName);
            }
        }

        private void UpdateRecentFilesMenu()
        {
            this.mRecentFilesMenuItem.DropDownItems.Clear();
            foreach (string file in this.mMRUManager.Data)
            {
                ToolStripMenuItem item = new ToolStripMenuItem(MRUManager.ShortenPathName(file, 60));
                item.Tag = file;
                item.Click += this.OnRecentFileClick;
                this.mRecentFilesMenuItem.DropDownItems.Add(item);
            }
            this.mRecentFilesMenuItem.Enabled = this.mMRUManager.Count > 0;
        }

        /// <summary>
        /// A second instance broadcasts WMSHOWME: this window comes to the front.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == NativeMethods.WMSHOWME)
            {
                if (FormWindowState.Minimized == this.WindowState)
                {
                    this.WindowState = FormWindowState.Normal;
                }
                this.Activate();
            }
            base.WndProc(ref m);
        }

        #endregion Methods

        #region EventHandler

        private void OnOpenClick(object sender, EventArgs e)
        {
            this.LoadIniFile(null);
        }

        private void OnSaveAsClick(object sender, EventArgs e)
        {
            this.SaveIniFileAs();
        }

        private void OnRecentFileClick(object sender, EventArgs e)
        {
            this.LoadIniFile((string)((ToolStripMenuItem)sender).Tag);
        }

        private void OnExitClick(object sender, EventArgs e)
        {
            this.Close();
        }

        private void OnAboutClick(object sender, EventArgs e)
        {
            using (AboutBox aboutBox = new AboutBox())
            {
                aboutBox.ShowDialog(this);
            }
        }

        private void OnDragEnter(object sender, DragEventArgs e)
        {
            e.Effect = e.Data.GetDataPresent(DataFormats.FileDrop) ? DragDropEffects.Copy : DragDropEffects.None;
        }

        private void OnDragDrop(object sender, DragEventArgs e)
        {
            string[] files = e.Data.GetData(DataFormats.FileDrop) as string[];
            if (null != files && 0 < files.Length)
            {
                this.LoadIniFile(files[0]);
            }
        }

        #endregion EventHandler

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.mSettingsView = new SettingsView();
            this.mMenuStrip = new MenuStrip();
            this.mFileMenuItem = new ToolStripMenuItem();
            this.mOpenMenuItem = new ToolStripMenuItem();
            this.mSaveAsMenuItem = new ToolStripMenuItem();
            this.mRecentFilesMenuItem = new ToolStripMenuItem();
            this.mExitMenuItem = new ToolStripMenuItem();
            this.mHelpMenuItem = new ToolStripMenuItem();
            this.mAboutMenuItem = new ToolStripMenuItem();
            this.mMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // mSettingsView
            // 
            this.mSettingsView.Dock = DockStyle.Fill;
            this.mSettingsView.Name = "mSettingsView";
            this.mSettingsView.TabIndex = 1;
            // 
            // mMenuStrip
            // 
            this.mMenuStrip.Items.AddRange(new ToolStripItem[] { this.mFileMenuItem, this.mHelpMenuItem });
            this.mMenuStrip.Name = "mMenuStrip";
            this.mMenuStrip.TabIndex = 0;
            // 
            // mFileMenuItem
            // 
            this.mFileMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
                this.mOpenMenuItem,
                this.mSaveAsMenuItem,
                this.mRecentFilesMenuItem,
                new ToolStripSeparator(),
                this.mExitMenuItem});
            this.mFileMenuItem.Name = "mFileMenuItem";
            this.mFileMenuItem.Text = "&File";
            // 
            // mOpenMenuItem
            // 
            this.mOpenMenuItem.Name = "mOpenMenuItem";
            this.mOpenMenuItem.ShortcutKeys = Keys.Control | Keys.O;
            this.mOpenMenuItem.Text = "&Open...";
            this.mOpenMenuItem.Click += new EventHandler(this.OnOpenClick);
            // 
            // mSaveAsMenuItem
            // 
            this.mSaveAsMenuItem.Enabled = false;
            this.mSaveAsMenuItem.Name = "mSaveAsMenuItem";
            this.mSaveAsMenuItem.Text = "Save &As...";
            this.mSaveAsMenuItem.Click += new EventHandler(this.OnSaveAsClick);
            // 
            // mRecentFilesMenuItem
            // 
            this.mRecentFilesMenuItem.Name = "mRecentFilesMenuItem";
            this.mRecentFilesMenuItem.Text = "&Recent Files";
            // 
            // mExitMenuItem
            // 
            this.mExitMenuItem.Name = "mExitMenuItem";
            this.mExitMenuItem.Text = "E&xit";
            this.mExitMenuItem.Click += new EventHandler(this.OnExitClick);
            // 
            // mHelpMenuItem
            // 
            this.mHelpMenuItem.DropDownItems.Add(this.mAboutMenuItem);
            this.mHelpMenuItem.Name = "mHelpMenuItem";
            this.mHelpMenuItem.Text = "&Help";
            // 
            // mAboutMenuItem
            // 
            this.mAboutMenuItem.Name = "mAboutMenuItem";
            this.mAboutMenuItem.Text = "&About...";
            this.mAboutMenuItem.Click += new EventHandler(this.OnAboutClick);
            // 
            // AE2RConfigForm
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(615, 341);
            this.Controls.Add(this.mSettingsView);
            this.Controls.Add(this.mMenuStrip);
            this.MainMenuStrip = this.mMenuStrip;
            this.Name = "AE2RConfigForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "AE2R Configuration";
            this.DragEnter += new DragEventHandler(this.OnDragEnter);
            this.DragDrop += new DragEventHandler(this.OnDragDrop);
            this.mMenuStrip.ResumeLayout(false);
            this.mMenuStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Windows Form Designer generated code
    }
}
