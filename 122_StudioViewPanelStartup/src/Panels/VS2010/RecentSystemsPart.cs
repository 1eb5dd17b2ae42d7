using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.View.Library.Classes;
using Studio.View.Module.Systems;

namespace Studio.View.Panel.Startup.Panels.VS2010
{
	public partial class RecentSystemsPart : UserControl
    {
        #region Fields

        /// <summary>
        /// This font is static, so one instance is shared by every date label of every panel.
        /// </summary>
        private static Font DescriptionFont = new Font("Tahoma", 7.25f, FontStyle.Regular);

        /// <summary>
        /// Holds the entry whose context menu is open. It is set on right-click, read by the three
        /// menu handlers, and cleared after each one runs.
        /// </summary>
        private MRUData mContextMenuMRUData = null;
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="RecentSystemsPart"/> class.
        /// </summary>
        public RecentSystemsPart()
		{
			InitializeComponent();
			LanguageResources.Manager.LanguageChanged += new EventHandler(Manager_LanguageChanged);
		}
        #endregion

		#region Event Handlers
		private void Manager_LanguageChanged(object sender, EventArgs e)
		{
            ChangeLanguage();
		}

		#endregion

        #region IResourceManaged Members

        /// <summary>
        /// Change the language
        /// </summary>
        /// <param name="rm"></param>
		public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
		{
            ChangeLanguage();
		}

        #region LanguageManaged Members

		public void ChangeLanguage()
		{
            mTitleLabel.Text = LanguageResources.GetString("RecentSystems");
            // The list is rebuilt here because the empty-list placeholder text is localized.
            UpdateMRU();
            mRemoveFromListTSMI.Text = LanguageResources.GetString("RemoveFromList");
            mOpenContainingFolderTSMI.Text = LanguageResources.GetString("OpenContainingFolder");
            mOpenSystemTSMI.Text = LanguageResources.GetString("OpenSystem");
        }

        #endregion

		/// <summary>
		/// Raises the <see cref="E:Load"/> event.
		/// </summary>
		/// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

			// Inside the designer, the panel does not fill the list or subscribe to list events.
			if (DesignMode == true)
				return;

			// Any failure during setup is swallowed, so the panel still loads, though possibly
			// without live list updates.
			try
			{
                ChangeLanguage();
				if (MRUSystems.Instance != null) // We are at runtime
                {
                    MRUSystems.Instance.ItemAdded += new EventHandler<EventArgs<MRUData>>(OnMRUDataChanged);
                    MRUSystems.Instance.ItemRemoved += new EventHandler<EventArgs<MRUData>>(OnMRUDataChanged);
                    MRUSystems.Instance.Loaded += new EventHandler(OnMRDUSystemLoaded);
                }
			}
            catch (Exception)
            {
            }
		}

        /// <summary>
        /// Handle MRU System changed event.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="Melrovex.Common.EventArgs"/> instance containing the event data.</param>
        private void OnMRUDataChanged(object sender, EventArgs<MRUData> e)
        {
            UpdateMRU();
        }

        /// <summary>
        /// Handle recent system click event.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.LinkLabelLinkClickedEventArgs"/> instance containing the event data.</param>
        private void OnRecentSystemClick(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // LinkLabel derives from Label, so this cast accepts the link labels built in
            // UpdateMRU.
            Label label = sender as Label;

            if (label == null)
                return;

            MRUData mruData = label.Tag as MRUData;
            if (mruData == null)
                return;

            // A left click opens the system directly. A right click remembers the entry and shows
            // the menu at the cursor. Other buttons are ignored.
            switch (e.Button)
            {
                case MouseButtons.Left:
                    OpenSystem(mruData.Path);
                    break;
                case MouseButtons.Right:
                    mContextMenuMRUData = mruData;
                    mMRUItemContextMenuStrip.Show(Cursor.Position);
                    break;
            }
        }

        /// <summary>
        /// Open a system at a given path.
        /// </summary>
        /// <param name="path">The path.</param>
        private void OpenSystem(string path)
        {
            // Opening depends on the Systems view module being registered under this key. If it is
            // absent or of another type, the request does nothing.
            if (ViewModulesCollection.Instance.Contains("Studio.View.Module.Systems.ViewModule"))
            {
                ViewModule viewModuleSystems = ViewModulesCollection.Instance["Studio.View.Module.Systems.ViewModule"] as ViewModule;
                if (viewModuleSystems != null)
                {
                    viewModuleSystems.OpenSystem(path);
                }
            }
        }

        /// <summary>
        /// Handles the Loaded event of the MRU systems list.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnMRDUSystemLoaded(object sender, EventArgs e)
        {
            UpdateMRU();
        }

        private void UpdateMRU()
        {
            // List events may arrive on another thread. The rebuild is sent to the UI thread
            // because controls may only be touched there. Invoke waits until the rebuild has
            // finished.
            if (mRecentSystemsFlowLayoutPanel.InvokeRequired)
            {
                Invoke(new MethodInvoker(this.UpdateMRU));
            }
            else
            {
                // Clean
                foreach (Control control in mRecentSystemsFlowLayoutPanel.Controls)
                {
                    LinkLabel linkLabel = control as LinkLabel;
                    if (linkLabel != null)
                    {
                        // Detach the tooltip and the click handler so that neither keeps a
                        // reference to the labels about to be cleared.
                        mToolTip.SetToolTip(linkLabel, null);
                        linkLabel.LinkClicked -= OnRecentSystemClick;
                    }
                }

                mRecentSystemsFlowLayoutPanel.Controls.Clear();

                // Fill
                if (MRUSystems.Instance.Collection.Length == 0)
                {
                    // This placeholder is a plain Label, so the clean-up loop above skips it on
                    // the next rebuild.
                    Label labelEmpty = new Label();
                    labelEmpty.Text = string.Format("- {0} -", LanguageResources.GetString("Empty"));
                    labelEmpty.ForeColor = Color.LightGray;
                    mRecentSystemsFlowLayoutPanel.Controls.Add(labelEmpty);
                }
                else
                {
                    // Each entry adds two controls, the link and then its date. The top-down,
                    // non-wrapping flow stacks them in list order.
                    foreach (MRUData mruData in MRUSystems.Instance.Collection)
                    {
                        // Link
                        string systemName = Path.GetFileNameWithoutExtension(mruData.Path);

                        LinkLabel linkLabel = new LinkLabel();
                        linkLabel.AutoSize = true;
                        linkLabel.Text = systemName;
                        linkLabel.TextAlign = ContentAlignment.MiddleLeft;
                        linkLabel.LinkColor = Color.Navy;
                        linkLabel.VisitedLinkColor = Color.Navy;
                        linkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(OnRecentSystemClick);
                        // OnRecentSystemClick and the context menu read the entry back from Tag.
                        linkLabel.Tag = mruData;
                        // The 21 px left padding leaves room for the icon aligned at MiddleLeft,
                        // so the text does not draw over it.
                        linkLabel.Padding = new Padding(21, 2, 0, 2);
                        linkLabel.Margin = new Padding(7, 3, 0, 0);
                        linkLabel.LinkBehavior = LinkBehavior.HoverUnderline;
                        // With mnemonics off, an '&' in a file name is shown as-is instead of
                        // becoming an access key.
                        linkLabel.UseMnemonic = false;
                        linkLabel.MouseHover += new EventHandler(OnMouseHover);

                        linkLabel.Image = Studio.View.Panel.Startup.Properties.Resources.System16;
                        linkLabel.ImageAlign = ContentAlignment.MiddleLeft;

                        linkLabel.BackColor = Color.FromKnownColor(KnownColor.Transparent);
                        if (mToolTip.Container != null)
                        {
                            mToolTip.SetToolTip(linkLabel, string.Format("Path: {0}{1}Date: {2}", mruData.Path, Environment.NewLine, mruData.Date));
                        }

                        mRecentSystemsFlowLayoutPanel.Controls.Add(linkLabel);

                        // Date
                        Label labelDate = new Label();
                        labelDate.Text = string.Format("{0}", mruData.Date);
                        labelDate.ForeColor = Color.Gray;
                        labelDate.Font = DescriptionFont;
                        labelDate.Padding = new Padding(0, 0, 0, 0);
                        // This margin indents the date under the link so it lines up beneath the
                        // name text.
                        labelDate.Margin = new Padding(32, 0, 0, 0);
                        labelDate.BackColor = Color.FromKnownColor(KnownColor.Transparent);

                        mRecentSystemsFlowLayoutPanel.Controls.Add(labelDate);
                    }
                }
            }
        }

        /// <summary>
        /// Handle recent system mouse hover event.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnMouseHover(object sender, EventArgs e)
        {
        }            

        /// <summary>
        /// Handles the Scroll event of the mRecentSystemsFlowLayoutPanel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.ScrollEventArgs"/> instance containing the event data.</param>
        private void OnFlowLayoutPanelScroll(object sender, ScrollEventArgs e)
        {
            // Invalidate(true) also repaints the child labels, so their transparent backgrounds
            // redraw after the content moves.
            mRecentSystemsFlowLayoutPanel.Invalidate(true);
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Handle OpenSystemTSMI's Click event
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnOpenSystemClick(object sender, EventArgs e)
        {
            // This relies on the entry stored by the right-click that opened the menu.
            OpenSystem(mContextMenuMRUData.Path);
            mContextMenuMRUData = null;
        }

        /// <summary>
        /// Handle OpenContainingFolderTSMI's Click event
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnOpenContainingFolderClick(object sender, EventArgs e)
        {
            string path = Path.GetDirectoryName(mContextMenuMRUData.Path);
            ProcessStartInfo psi = new ProcessStartInfo();
            // "/select" makes Explorer open the parent folder with the file highlighted. The
            // quotes keep paths with spaces as a single argument.
            psi.Arguments = string.Format("/select, \"{0}\"", mContextMenuMRUData.Path);
            psi.UseShellExecute = true;
            psi.WorkingDirectory = path;
            psi.FileName = @"explorer.exe";
            try
            {
                Process.Start(psi);
            }
            catch (Exception ex)
            {
                // A failure to start Explorer is reported to the user instead of being propagated.
                MessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            } 
            finally
            {
                // The stored entry is cleared whether or not Explorer started.
                mContextMenuMRUData = null;
            }
        }

        /// <summary>
        /// Handle RemoveFromListTSMI's Click event
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnRemoveFromListClick(object sender, EventArgs e)
        {
            MRUSystems.Instance.Remove(mContextMenuMRUData.Path);
            mContextMenuMRUData = null;
        }
        #endregion
    }
}
