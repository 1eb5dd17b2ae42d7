/*
 * Supplies the shared toolbar and context menu for device-port nodes, with send, extract,
 * supervise and set-default entries. The edit and delete entries are removed after the base build.
 * Each time the selection changes, entries are shown or hidden from the port's accessibility and
 * default flag. Build, language refresh and Dispose work on the same item fields, so the build
 * methods must run before the other two. Subclasses get the extract and supervise items through
 * protected fields.
 */
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV.Elements.Device;
using Studio.View.Module.General.Properties;
using Melrovex.Globalization;
using Studio.MsgBox;
using Studio.Security;
using System.Globalization;
using Studio.Logger;


namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// AbstractDevicePort Node Helper.
    /// </summary>
    public abstract class AbstractDevicePortNodeHelper : AbstractEditableNodeHelper
    {
        #region Protected fields
        /// <summary>
        /// Created in BulidContextMenu and BuildToolBar, so they are null until those build methods
        /// have run.
        /// </summary>
        protected ToolStripMenuItem mExtractTSMI;
        protected ToolStripMenuItem mSuperviseTSMI;
        protected ToolStripButton mExtractTSB;
        protected ToolStripButton mSuperviseTSB;
        #endregion Protected fields

        #region Private fields
        private ToolStripMenuItem mSetDefaultTSMI;
        private ToolStripButton mSetDefaultTSB;
        #endregion Private fields

        /// <summary>
        /// Initializes a new instance of the <see cref="AbstractDevicePortNodeHelper"/> class.
        /// </summary>
        protected AbstractDevicePortNodeHelper()
            : base()
        {
        }

        #region Override

        #region Context menu
        /// <summary>
        /// Builds the context menu.
        /// </summary>
        protected override void BulidContextMenu()
        {
            // The menu items are created before they are added to the menu, and are set up
            // afterwards.
            mSetDefaultTSMI = new ToolStripMenuItem();
            mExtractTSMI = new ToolStripMenuItem();
			mSuperviseTSMI = new ToolStripMenuItem();

            // The order of this array is the order shown to the user, with a separator before
            // set-default.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] 
            { 
                mSendTSMI,
                mExtractTSMI,
                mExtractAllRecordsTSMI,
                mExtractAllConfigurationsTSMI,
				mSuperviseTSMI,
                new ToolStripSeparator(),
                mSetDefaultTSMI
            });

            // 
            // mSetDefaultTSMI
            // 
            mSetDefaultTSMI.Name = "mSetDefaultTSMI";
            mSetDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSMI.Image = Resources.PushpinHS;
            // 
            // mExtractTSMI
            // 
            mExtractTSMI.Name = "mExtractTSMI";
            // The label is the localized word followed by "..."; the invariant culture is used
            // because the format adds only that literal suffix.
            mExtractTSMI.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("Extract"));
            mExtractTSMI.Image = Resources.DownloadHS;
			//
			// mSuperviseTSMI
			// 
			mSuperviseTSMI.Name = "mSuperviseTSMI";
			mSuperviseTSMI.Text = string.Format(
				CultureInfo.InvariantCulture, 
				"{0}...", 
				LanguageResources.GetString("SuperviseDevice"));
			mSuperviseTSMI.Image = Resources.gear_2;

            // CommandManager
            CommandManager.GetCommand("NodeSetDefaultPort").InvokerAdd(mSetDefaultTSMI);

            // The base build runs after the port items are added, so its own entries come after
            // them.
            base.BulidContextMenu();

            // This must come after the base build so that the edit and delete entries set up there
            // can be taken out; device ports keep neither.
            NodeContextMenu.Items.Remove(mEditTSMI);
            NodeContextMenu.Items.Remove(mDeleteTSMI);
        }
        #endregion

        #region Toolbar
        /// <summary>
        /// Builds the tool bar.
        /// </summary>
        protected override void BuildToolBar()
        {
            mSetDefaultTSB = new ToolStripButton();
            mExtractTSB = new ToolStripButton();
			mSuperviseTSB = new ToolStripButton();
			
            NodeToolStrip.Items.AddRange(new ToolStripItem[] 
            { 
                mSendTSB,
                mExtractTSB,
                mSuperviseTSB,
                new ToolStripSeparator(),
                mSetDefaultTSB
            });

            // 
            // mSetDefaultTSB
            // 
            mSetDefaultTSB.Name = "mSetDefaultTSB";
            mSetDefaultTSB.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSB.Image = Resources.PushpinHS;
            mSetDefaultTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            // 
            // mExtractTSB
            // 
            mExtractTSB.Name = "mExtractTSB";
            mExtractTSB.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("Extract"));
            mExtractTSB.Image = Resources.DownloadHS;
            mExtractTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
			//
			// mSuperviseTSB
			// 
			mSuperviseTSB.Name = "mSuperviseTSB";
			mSuperviseTSB.Text = string.Format(
				CultureInfo.InvariantCulture, 
				"{0}...", 
				LanguageResources.GetString("SuperviseDevice"));
			mSuperviseTSB.Image = Resources.gear_2;
			mSuperviseTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Add commands
            CommandManager.GetCommand("NodeSetDefaultPort").InvokerAdd(mSetDefaultTSB);

            // As in the context menu, the removal of edit and delete follows the base build.
            base.BuildToolBar();

            NodeToolStrip.Items.Remove(mEditTSB);
            NodeToolStrip.Items.Remove(mDeleteTSB);
        }
        #endregion

        /// <summary>
        /// Ons the change language.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // Every label is rebuilt with the same resource key and format used at build time, so
            // a new entry needs an update here as well.
            mSetDefaultTSB.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");

            mExtractTSMI.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("Extract"));
            mExtractTSB.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("Extract"));
			mSuperviseTSB.Text = string.Format(
				CultureInfo.InvariantCulture, 
				"{0}...", 
				LanguageResources.GetString("SuperviseDevice"));
			mSuperviseTSMI.Text = string.Format(
				CultureInfo.InvariantCulture, 
				"{0}...", 
				LanguageResources.GetString("SuperviseDevice"));

            base.OnChangeLanguage();
        }

        /// <summary>
        /// Determines whether [is selection acceptable] [the specified proxy].
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // A null proxy or one whose data is not a DataDevicePort leaves every item as it is,
            // and only the base handler runs.
            if (proxy != null)
            {
                DataDevicePort node = proxy.Data as DataDevicePort;
                // Check acceptability of nodes selected
                if (node != null)
                {
					bool accessible = Tools.IsElementAccessible(proxy.Data);
					mSetDefaultTSB.Available &= accessible;
					mSetDefaultTSMI.Available &= accessible;
					mSendTSMI.Available = accessible;
					mSendTSB.Available = accessible;
					// Extract is shown only when the port is accessible and the extract item has
					// at least one sub-entry; the toolbar button copies the menu item's result.
					mExtractTSMI.Available = (accessible && (mExtractTSMI.DropDownItems.Count > 0));
					mExtractTSB.Available = mExtractTSMI.Available;

					mSuperviseTSB.Available = accessible;
					mSuperviseTSMI.Available = accessible;

                    // Set-default is hidden for the port that is already the default. For example,
                    // an accessible port with IsDefault true gives true && !true, so the entry is
                    // hidden.
                    mSetDefaultTSB.Available = !node.IsDefault & accessible;
                    mSetDefaultTSMI.Available = !node.IsDefault & accessible;

                }
            }
            // The base handler runs after the port-specific availability has been set.
            base.OnSelectionChanged(proxy);
        }

		public override string CompatibleType
		{
			get
			{
				// Returns the namespace-qualified name of DataDevicePort, as produced by
				// Type.ToString.
				return typeof(DataDevicePort).ToString();
            }
		}
        #endregion

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure base disposal runs even if removing a command binding
            // throws.
            try
            {
                if (disposing)
                {
                    // Remove command
                    CommandManager.GetCommand("NodeSetDefaultPort").InvokerRemove(mSetDefaultTSMI);
                    CommandManager.GetCommand("NodeSetDefaultPort").InvokerRemove(mSetDefaultTSB);

					mSuperviseTSMI.Dispose();
                    mSetDefaultTSMI.Dispose();
                    mExtractTSMI.Dispose();
					mSendTSB.Dispose();
					mSuperviseTSB.Dispose();
					mSetDefaultTSB.Dispose();
                    mExtractTSB.Dispose();
					}
				}
				finally
				{
					base.Dispose (disposing);
				}
		}
}
}
