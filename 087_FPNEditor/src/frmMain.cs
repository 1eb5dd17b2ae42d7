using System;
using System.Windows.Forms;
using IEC61850_IED_Configurator;

namespace FPN_Editor
{
    /// <summary>
    /// The fPN editor's main window: an MDI parent holding one document window (frmFpnView) per fPN
    /// project, with the File, View and Help menus and a status line.
    /// </summary>
    public class frmMain : Form, IMainForm
    {
        private readonly MenuStrip mMenu = new MenuStrip();
        private readonly StatusStrip mStatus = new StatusStrip();
        private readonly ToolStripStatusLabel mPrimaryStatus = new ToolStripStatusLabel();

        public frmMain()
        {
            Text = "IEC 61850 fPN Editor";
            IsMdiContainer = true;
            Width = 1000;
            Height = 700;

            ToolStripMenuItem file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&New fPN project...", null, (s, e) => NewProject());
            file.DropDownItems.Add("&Open...", null, (s, e) => { using (OpenFileDialog d = new OpenFileDialog { Filter = "fPN project (*.fpn)|*.fpn" }) if (d.ShowDialog(this) == DialogResult.OK) OpenProject(d.FileName); });
            file.DropDownItems.Add("&Save", null, (s, e) => SaveProject(false));
            file.DropDownItems.Add("Save &As...", null, (s, e) => SaveProject(true));
            file.DropDownItems.Add("&Close", null, (s, e) => { if (ActiveMdiChild != null) ActiveMdiChild.Close(); });
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add("E&xit", null, (s, e) => Close());
            ToolStripMenuItem view = new ToolStripMenuItem("&View");
            view.DropDownItems.Add("&Map", null, (s, e) => { if (ActiveView != null) ActiveView.LoadMapView(); });
            view.DropDownItems.Add("&Compare", null, (s, e) => { if (ActiveView != null) ActiveView.LoadCompareView(); });
            ToolStripMenuItem help = new ToolStripMenuItem("&Help");
            help.DropDownItems.Add("&About", null, (s, e) => { using (frmAbout about = new frmAbout()) about.ShowDialog(this); });
            mMenu.Items.AddRange(new ToolStripItem[] { file, view, help });
            mStatus.Items.Add(mPrimaryStatus);

            MainMenuStrip = mMenu;
            Controls.Add(mMenu);
            Controls.Add(mStatus);
            MdiChildActivate += (s, e) => UpdateTitle();
        }

        public MenuStrip TheMenuStrip
        {
            get { return mMenu; }
        }

        public frmFpnView ActiveView
        {
            get { return ActiveMdiChild as frmFpnView; }
        }

        public void UpdatePrimaryStatus(string msg)
        {
            mPrimaryStatus.Text = msg;
            mStatus.Refresh();
        }

        public void ResetStatus()
        {
            mPrimaryStatus.Text = string.Empty;
        }

        public void UpdateTitle()
        {
            Text = ActiveMdiChild == null ? "IEC 61850 fPN Editor" : "IEC 61850 fPN Editor - " + ActiveMdiChild.Text;
        }

        /// <summary>
        /// Asks for the SCD, the virtual IED and the physical ICD; the dialog opens the new project's
        /// map or compare view in this window.
        /// </summary>
        public void NewProject()
        {
            using (frmFpnIedSel dialog = new frmFpnIedSel())
            {
                dialog.Owner = this;
                dialog.ShowDialog(this);
            }
            ResetStatus();
        }

        /// <summary>
        /// Opens a saved fPN project in its map view; null when it can't be read (the user is told).
        /// </summary>
        public frmFpnView OpenProject(string path)
        {
            frmFpnView view = new frmFpnView(path);
            if (!string.IsNullOrEmpty(view.ErrorMessage))
            {
                cApplicationMessageBox.Show(view.ErrorMessage + Environment.NewLine + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
                view.Dispose();
                return null;
            }
            view.MdiParent = this;
            view.Dock = DockStyle.Fill;
            view.LoadMapView();
            view.Show();
            view.ReportMissingMandatoryDO();
            UpdateTitle();
            return view;
        }

        public void SaveProject(bool saveAs)
        {
            frmFpnView view = ActiveView;
            if (view == null)
                return;
            string path = view.ProjectPath;
            if (saveAs || string.IsNullOrEmpty(path))
            {
                using (SaveFileDialog d = new SaveFileDialog { Filter = "fPN project (*.fpn)|*.fpn" })
                {
                    if (d.ShowDialog(this) != DialogResult.OK)
                        return;
                    path = d.FileName;
                }
            }
            UpdatePrimaryStatus(My.Resources.SavingFPNProject);
            try
            {
                view.SaveProject(path);
                UpdatePrimaryStatus(My.Resources.FPNProjectSaved);
            }
            catch (Exception ex)
            {
                cApplicationMessageBox.Show(My.Resources.FPNProjectSavedFailed + Environment.NewLine + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            UpdateTitle();
        }
    }
}
