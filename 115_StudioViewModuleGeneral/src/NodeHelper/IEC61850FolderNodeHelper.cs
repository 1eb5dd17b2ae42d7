/*
 * Supplies the tree-list node behaviour for IEC 61850 folders. It builds the folder element and
 * adds active-bank and inactive-bank extract items to both the toolbar and the context menu, bound
 * to the "ExtractActiveBank" and "ExtractInActiveBank" commands and unbound again in Dispose. On
 * each compatible selection, OnSelectionChanged derives three flags from the parent device's
 * protocol and, for one protocol, from a number parsed out of device.Model. Those flags, the
 * template state and the device's online and offline permissions then set the visibility and
 * enabled state of this class's items and of the base add, paste, explore and properties items.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.Properties;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Module.Security;
using Studio.Data.Library.Device;
using Studio.Security;

namespace Studio.View.Module.General.NodeHelper
{
	/// <summary>
    /// Defines a helper to manage GUI element(s).
	/// </summary>
	public class IEC61850FolderNodeHelper : AbstractExFileFolderNodeHelper
	{
		#region Attributes

        protected ToolStripMenuItem mExtractActiveBankTSMI;

        protected ToolStripButton mExtractActiveBankTSB;

        protected ToolStripMenuItem mExtractInActiveBankTSMI;

        protected ToolStripButton mExtractInActiveBankTSB;

		#endregion

		#region Constructor(s), Destructor and Releaser

		/// <summary>
		/// Releases unused resources. When overridden in a derived class, releases the unmanaged resources used by the 
		/// derived class and optionally releases the managed resources.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Removes the four command bindings made by the builders. The finally block makes
			// base.Dispose run even if a removal throws. Both builders must have run before
			// disposal, because their fields are passed here.
			try
			{
                if (disposing)
                {
                    CommandManager.GetCommand("ExtractActiveBank").InvokerRemove(mExtractActiveBankTSB);
                    CommandManager.GetCommand("ExtractActiveBank").InvokerRemove(mExtractActiveBankTSMI);
                    CommandManager.GetCommand("ExtractInActiveBank").InvokerRemove(mExtractInActiveBankTSB);
                    CommandManager.GetCommand("ExtractInActiveBank").InvokerRemove(mExtractInActiveBankTSMI);
                }
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#endregion

		#region Getters / Setters

		public override String CompatibleType
		{
			get
			{
                // The base compatibility string gains a comma and the integer of
                // FileFolderEnum.IEC61850, formatted with InvariantCulture.
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)FileFolderEnum.IEC61850);
			}
		}

		#endregion

		#region TLVElement

		/// <see cref="Studio.View.Module.General.TLV.AbstractNodeHelper.CreateTLVElement"/>
		public override TLVElement CreateTLVElement(IElement element)
		{
			// A proxy of any other type leaves the as-cast null, and the method returns null for
			// callers to handle.
			IEC61850FolderProxy proxy = DataFacade.CreateProxy(element) as IEC61850FolderProxy;
			if (proxy != null)
			{
				IEC61850FolderTLVElement folder = new IEC61850FolderTLVElement(proxy) { Menu = base.NodeContextMenu, Toolbar = base.NodeToolStrip };
				folder.Refresh();
				return folder;
			}
			return null;
		}

		#endregion		

		#region Method(s)

		protected override void BuildToolBar()
		{
			base.BuildToolBar();

            mExtractActiveBankTSB = new ToolStripButton();
            mExtractInActiveBankTSB = new ToolStripButton();

            #region mExtractActiveBankTSB

            mExtractActiveBankTSB.Name = "mExtractActiveBankTSB";
            mExtractActiveBankTSB.Text = LanguageResources.GetString("ExtractActiveBank");
            mExtractActiveBankTSB.Image = Resources.DownloadHS;
            mExtractActiveBankTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            #endregion
            #region mExtractInActiveBankTSB

            mExtractInActiveBankTSB.Name = "mExtractInActiveBankTSB";
            mExtractInActiveBankTSB.Text = LanguageResources.GetString("ExtractInActiveBank");
            mExtractInActiveBankTSB.Image = Resources.DownloadHS;
            mExtractInActiveBankTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            #endregion

			//Add custom items
            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractActiveBankTSB, mExtractInActiveBankTSB });

			#region Command Binding

            // Bound after insertion. Dispose must remove every invoker added here and in
            // BulidContextMenu.
            CommandManager.GetCommand("ExtractActiveBank").InvokerAdd(mExtractActiveBankTSB);
            CommandManager.GetCommand("ExtractInActiveBank").InvokerAdd(mExtractInActiveBankTSB);

			#endregion
		}
		
		protected override void BulidContextMenu()
		{
            base.BulidContextMenu();

            mExtractActiveBankTSMI = new ToolStripMenuItem();

            #region mExtractActiveBankTSMI

            mExtractActiveBankTSMI.Name = "mExtractActiveBankTSMI";
            mExtractActiveBankTSMI.Text = LanguageResources.GetString("ExtractActiveBank");
            mExtractActiveBankTSMI.Image = Resources.DownloadHS;

            #endregion
            mExtractInActiveBankTSMI = new ToolStripMenuItem();

            #region mExtractInActiveBankTSMI

            mExtractInActiveBankTSMI.Name = "mExtractInActiveBankTSMI";
            mExtractInActiveBankTSMI.Text = LanguageResources.GetString("ExtractInActiveBank");
            mExtractInActiveBankTSMI.Image = Resources.DownloadHS;

            #endregion
                

			//Add custom items
            base.InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractActiveBankTSMI, mExtractInActiveBankTSMI });

			#region Command Binding

            CommandManager.GetCommand("ExtractActiveBank").InvokerAdd(mExtractActiveBankTSMI);
            CommandManager.GetCommand("ExtractInActiveBank").InvokerAdd(mExtractInActiveBankTSMI);

			#endregion
		}

		protected override void OnChangeLanguage()
		{
			// The four assignments below need the items created by the builders.
			base.OnChangeLanguage();

            mExtractActiveBankTSB.Text = LanguageResources.GetString("ExtractActiveBank");
            mExtractActiveBankTSMI.Text = LanguageResources.GetString("ExtractActiveBank");
            mExtractInActiveBankTSB.Text = LanguageResources.GetString("ExtractInActiveBank");
            mExtractInActiveBankTSMI.Text = LanguageResources.GetString("ExtractInActiveBank");
		}

		protected override void OnSelectionChanged(IElementProxy proxy)
		{
			// The base runs first. The Enabled lines below AND into whatever state it leaves on
			// the shared items.
			base.OnSelectionChanged(proxy);

			if (proxy != null && base.IsCompatible(proxy.Data))
			{
				bool bIsSupported = false;
                bool bIsSupportAI = false;
                bool bIsSupportAB = false;
                IEC61850FolderProxy iec61850Proxy = proxy as IEC61850FolderProxy;
                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device == null)
                {
                    // With no parent device, nothing below runs and this class's items keep their
                    // earlier state.
                    return;
                }
                bool bIsTemplate = false;
                // The flags change only for an IEC 61850 folder proxy that reports IsSupported and
                // whose device entry in DataFacade.Proxies is an IDeviceProxy. Otherwise every
                // flag and bIsTemplate stays false.
                if (iec61850Proxy != null && iec61850Proxy.IsSupported && DataFacade.Proxies[device] as IDeviceProxy != null)
                {
                    bIsTemplate = device.IsTemplate;
                    // For this protocol, the add-new items and the extract items depend on the
                    // number parsed from device.Model.
                    if (device.ProtocolType == (int)ConnexionTypeEnum.TCP_IP_MODBUS)
                    {
                        Int32 iMajorFWVersion = 0;
                        // A parse failure from empty, non-numeric, out-of-range or null text is
                        // swallowed and leaves 0. The folder then counts as supported, but neither
                        // bIsSupportAI nor bIsSupportAB is set.
                        try
                        {
                            iMajorFWVersion = Int32.Parse(device.Model);
                        }
                        catch (Exception) { }

                        // Model "620" parses to 620. Being at least 610 sets bIsSupportAI, and
                        // being below 630 leaves bIsSupportAB false, so the add-new items show and
                        // the bank extract items stay hidden. "630" or more sets both flags.
                        if (iMajorFWVersion >= 610)
                            bIsSupportAI = true;
                        if (iMajorFWVersion >= 630)
                            bIsSupportAB = true;

                        bIsSupported = true;
                    }
                    else if (device.ProtocolType == (int)ConnexionTypeEnum.MODBUS_OVER_TCP_IP)
                    {
                        // Modbus over TCP/IP needs no model check and turns on every flag.
                        bIsSupportAI = true;
                        bIsSupportAB = true;
                        bIsSupported = true;
                    }
                }
                bool accessibility = Tools.IsElementAccessible(proxy.Data);
                // Available shows or hides items, and separators copy their file item so that none
                // is left alone. Bank extract items are also hidden for template devices.
                mAddExistingFileTSB.Available = (accessibility && bIsSupported);
                mAddExistingSeparatorTSB.Available = mAddExistingFileTSB.Available;
                mAddExistingFileTSMI.Available = (accessibility && bIsSupported);
                mAddExistingSeparatorTSMI.Available = mAddExistingFileTSMI.Available;
                mAddNewFileTSB.Available = (accessibility && bIsSupportAI);
                mAddNewFileTSMI.Available = (accessibility && bIsSupportAI);
                mExtractActiveBankTSB.Available = (accessibility && bIsSupportAB && (!bIsTemplate));
                mExtractActiveBankTSMI.Available = mExtractActiveBankTSB.Available;
                mExtractInActiveBankTSB.Available = (accessibility && bIsSupportAB && (!bIsTemplate));
                mExtractInActiveBankTSMI.Available = mExtractInActiveBankTSB.Available;

                // Each offline item keeps its prior Enabled value only if the device allows IEC
                // 61850 offline operations, so these lines can disable but never enable.
                mShowPropertiesTSMI.Enabled = mShowPropertiesTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                mExploreTSMI.Enabled = mExploreTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                mPasteTSMI.Enabled = mPasteTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                mAddExistingFileTSB.Enabled = mAddExistingFileTSB.Enabled && device.AllowIEC61850OfflineOperations;
                mAddExistingSeparatorTSB.Enabled = mAddExistingSeparatorTSB.Enabled && device.AllowIEC61850OfflineOperations;
                mAddExistingFileTSMI.Enabled = mAddExistingFileTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                mAddExistingSeparatorTSMI.Enabled = mAddExistingSeparatorTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                // These copy mAddExistingFileTSMI after its update above, so they must stay below
                // it.
                mSafeRepositoryAddTSMI.Enabled = mAddExistingFileTSMI.Enabled;
                mSafeRepositorySeparator.Enabled = mAddExistingFileTSMI.Enabled;
                mAddNewFileTSB.Enabled = mAddNewFileTSB.Enabled && device.AllowIEC61850OfflineOperations;
                mAddNewFileTSMI.Enabled = mAddNewFileTSMI.Enabled && device.AllowIEC61850OfflineOperations;
                // The online-operation flag is assigned directly, so the extract items are enabled
                // whenever the device allows online operations.
                mExtractActiveBankTSB.Enabled = device.AllowIEC61850OnlineOperations;
                mExtractActiveBankTSMI.Enabled = device.AllowIEC61850OnlineOperations;
                mExtractInActiveBankTSB.Enabled = device.AllowIEC61850OnlineOperations;
                mExtractInActiveBankTSMI.Enabled = device.AllowIEC61850OnlineOperations;
			}
		}

		#endregion
	}
}
