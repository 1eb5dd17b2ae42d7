/*
 * Sets up the context menu and toolbar of an IEC103 device node. It adds items to read and send
 * the data model, extended-platform items to extract files and restart the device, and a log-off
 * item, and binds each item to a named command. On selection it shows or enables each item from
 * the device's flags: access rights, model support, extended platform, S30, template and file
 * transfer mode. BulidContextMenu creates the fields, and the dispose, language and selection
 * handlers use them later. CreateTLVElement wraps a device proxy for display.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Studio.Infrastructure;
using Studio.Data.Model;
using System.Globalization;
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Model.Configuration;
using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.View.Library;
using Studio.Data.Facade;
using Studio.Data.Driver.Iec103;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;
using Studio.Settings;

namespace Studio.View.Module.IEC103
{
    public class IEC103DeviceNodeHelper : AbstractDeviceNodeHelper
    {
        /// <summary>
        /// These items are null until BulidContextMenu runs; the other handlers assume it already
        /// has.
        /// </summary>
        protected ToolStripMenuItem mReadDataModelTSMI;
        protected ToolStripMenuItem mSendDataModelTSMI;
        protected ToolStripSeparator mDataModelOperationSeparatorTSMI;
        protected ToolStripMenuItem mIec103ExtPlatformRestartDeviceTSMI;
        protected ToolStripMenuItem mIec103ExtPlatformExtractDefaultFilesTSMI;
        protected ToolStripMenuItem mIec103ExtPlatformExtractCustomizedFileTSMI;
        protected ToolStripMenuItem mLogOffDeviceTSMI;
        protected ToolStripSeparator mLogOffDeviceSeparatorTSMI;

        #region Public properties

        public override string CompatibleType
        {
            get 
            {
                // Uses the DataDevice type name with the fixed value 3, not base.CompatibleType as
                // the folder helpers do.
                return String.Format(CultureInfo.InvariantCulture, "{0},{1}", typeof(DataDevice).ToString(), 3);
            }
        }

		#endregion

		#region Constructor and destructor

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
                    // Detaches each of the six items bound in BulidContextMenu before the base
                    // disposal runs.
                    CommandManager.GetCommand("ReadDataModelIec103").InvokerRemove(mReadDataModelTSMI);
                    CommandManager.GetCommand("SendDataModelIec103").InvokerRemove(mSendDataModelTSMI);
				    CommandManager.GetCommand("Iec103ExtendedPlatformRestartDevice").InvokerRemove(mIec103ExtPlatformRestartDeviceTSMI);
				    CommandManager.GetCommand("Iec103ExtendedPlatformExtractDefaultFiles").InvokerRemove(mIec103ExtPlatformExtractDefaultFilesTSMI);
				    CommandManager.GetCommand("Iec103ExtendedPlatformExtractCustomizedFiles").InvokerRemove( mIec103ExtPlatformExtractCustomizedFileTSMI);
                    CommandManager.GetCommand("LogOffDevice").InvokerRemove(mLogOffDeviceTSMI); 
					mLogOffDeviceTSMI.Dispose();
					mLogOffDeviceSeparatorTSMI.Dispose();
                }
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#endregion

		#region Public methods

		public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the element does not yield an IDeviceProxy.
            IDeviceProxy proxy = (DataFacade.CreateProxy(element) as IDeviceProxy);
            if (proxy != null)
            {
                TLVElement elt = new IEC103DeviceTLVElement(proxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip,
                };
                elt.Refresh();
                return elt;
            }
            
            return null;
        }

        #endregion

        #region Protected methods

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mReadDataModelTSMI = new ToolStripMenuItem();
            mSendDataModelTSMI = new ToolStripMenuItem();
            mDataModelOperationSeparatorTSMI = new ToolStripSeparator();
            mIec103ExtPlatformRestartDeviceTSMI = new ToolStripMenuItem();
            mIec103ExtPlatformExtractCustomizedFileTSMI = new ToolStripMenuItem();
            mIec103ExtPlatformExtractDefaultFilesTSMI = new ToolStripMenuItem();
            mLogOffDeviceTSMI = new ToolStripMenuItem();
			mLogOffDeviceSeparatorTSMI = new ToolStripSeparator();

            // Inserts the read and send items, their separator, the log-off item and its
            // separator, and the inherited cyclic scan item as one group, in this order.
            this.InsertItemsIntoContextMenu( new ToolStripItem[] { 
				mReadDataModelTSMI,
				mSendDataModelTSMI,
				mDataModelOperationSeparatorTSMI,
				mLogOffDeviceTSMI,
				mLogOffDeviceSeparatorTSMI,
				mCyclicSubstationScanTSMI});


			// All three extended-platform items are placed using the inherited disassociate item
			// as the anchor.
			this.InsertItemIntoContextMenu(mDisassociateDeviceTSMI, mIec103ExtPlatformExtractDefaultFilesTSMI);
			this.InsertItemIntoContextMenu(mDisassociateDeviceTSMI, mIec103ExtPlatformExtractCustomizedFileTSMI);
			this.InsertItemIntoContextMenu(mDisassociateDeviceTSMI, mIec103ExtPlatformRestartDeviceTSMI);


			mReadDataModelTSMI.Name = "mReadDataModelTSMI";
            mReadDataModelTSMI.Text = LanguageResources.GetString("ReadDataModel") + "...";
            mReadDataModelTSMI.Image = Properties.Resources.DownloadHS;

            mSendDataModelTSMI.Name = "mSendDataModelTSMI";
            mSendDataModelTSMI.Text = LanguageResources.GetString("SendDataModel") + "...";
            mSendDataModelTSMI.Image = Properties.Resources.UploadHS;

            mIec103ExtPlatformExtractDefaultFilesTSMI.Name = "mExtractDefaultFilesTSMI";
            // Invariant culture only formats the trailing ellipsis; the label itself comes
            // localized from the resources.
            mIec103ExtPlatformExtractDefaultFilesTSMI.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ExtractDefaultFiles"));
            mIec103ExtPlatformExtractDefaultFilesTSMI.Image = Properties.Resources.DownloadHS;

            mIec103ExtPlatformExtractCustomizedFileTSMI.Name = "mExtractCustomizedFileTSMI";
            mIec103ExtPlatformExtractCustomizedFileTSMI.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString( "ExtractCustomizedFiles"));
            mIec103ExtPlatformExtractCustomizedFileTSMI.Image = Properties.Resources.DownloadHS;

            mIec103ExtPlatformRestartDeviceTSMI.Name = "mIec103ExtPlatformRestartDeviceTSMI";
            mIec103ExtPlatformRestartDeviceTSMI.Text = LanguageResources.GetString("RestartDevice");
            
            mLogOffDeviceTSMI.Name = "mLogOffDeviceTSMI";
			mLogOffDeviceTSMI.Text = LanguageResources.GetString("LogOffDevice");
            mLogOffDeviceTSMI.Image = Properties.Resources.DownloadHS;

			// Each binding here has a matching InvokerRemove in Dispose; add both together when
			// adding an item.
			CommandManager.GetCommand("ReadDataModelIec103").InvokerAdd(mReadDataModelTSMI);
            CommandManager.GetCommand("SendDataModelIec103").InvokerAdd(mSendDataModelTSMI);
            CommandManager.GetCommand("Iec103ExtendedPlatformRestartDevice").InvokerAdd(mIec103ExtPlatformRestartDeviceTSMI);
            CommandManager.GetCommand("Iec103ExtendedPlatformExtractDefaultFiles").InvokerAdd(mIec103ExtPlatformExtractDefaultFilesTSMI);
            CommandManager.GetCommand("Iec103ExtendedPlatformExtractCustomizedFiles").InvokerAdd(mIec103ExtPlatformExtractCustomizedFileTSMI);
            CommandManager.GetCommand("LogOffDevice").InvokerAdd(mLogOffDeviceTSMI);
        }

        /// <summary>
        /// Repeats the label formulas of BulidContextMenu; the two places must be kept in step.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
			mReadDataModelTSMI.Text = LanguageResources.GetString("ReadDataModel") + "...";
            mSendDataModelTSMI.Text = LanguageResources.GetString("SendDataModel") + "...";
            mIec103ExtPlatformExtractDefaultFilesTSMI.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ExtractDefaultFiles"));
            mIec103ExtPlatformExtractCustomizedFileTSMI.Text = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ExtractCustomizedFiles"));
            mIec103ExtPlatformRestartDeviceTSMI.Text = LanguageResources.GetString("RestartDevice");
            mLogOffDeviceTSMI.Text = LanguageResources.GetString("LogOffDevice");
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy != null &&  IsCompatible(proxy.Data))
            {
                // The selected element is itself the device here, not a parent as in the folder
                // helpers.
                DataDevice d = proxy.Data as DataDevice;
                bool accessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool modelSupportOk = false;
                bool transferMode = false;
                bool extPlatform = false;
				bool s30 = false;
				bool isTemplate = false;

				// The flags stay false unless the device has a registered proxy. An unregistered
				// device therefore counts as unsupported, not extended-platform, not S30 and not a
				// template.
				if( d != null && DataFacade.Proxies.Contains( d))
				{
					modelSupportOk = ( (IDeviceProxy)DataFacade.Proxies[d]).IsModelSupported;
	                transferMode = d.AllowFileTransferModeOperations;
	                extPlatform = d.ExtendedPlatform;
					s30 = d.IsS30Device;
					isTemplate = d.IsTemplate;
				}

				// Send is offered when the element is accessible and either its model is supported
				// or transfer mode is allowed, and never for templates. For example, accessible,
				// unsupported model, transfer mode on and not a template gives true.
				mSendTSB.Available = accessible && (modelSupportOk || d.AllowFileTransferModeOperations) && !isTemplate;
				mSendTSMI.Available = accessible && (modelSupportOk || d.AllowFileTransferModeOperations) && !isTemplate;
				
				// Transfer mode forces send to be enabled, overriding what the base call set.
				if( d.AllowFileTransferModeOperations)
				{					
					mSendTSB.Enabled = true;
					mSendTSMI.Enabled = true;
				}
				
				// S30 devices hide send and both extract-all items. This must come after the send
				// assignments above or they would show the items again.
				if( s30)
				{
					mSendTSMI.Available = false;
					mSendTSB.Available = false;
					mExtractAllRecordsTSMI.Available = false;
					mExtractAllConfigurationsTSMI.Available = false;
				}

				// Reading and sending the data model need a device that is not extended-platform,
				// while the extended-platform items below need one that is. Because both also
				// require accessible and not a template, a device gets one set or the other, never
				// both.
				mReadDataModelTSMI.Available = accessible && !extPlatform && !s30 && !isTemplate;
				mSendDataModelTSMI.Available = accessible && !extPlatform && !s30 && !isTemplate;
				mDataModelOperationSeparatorTSMI.Available = !extPlatform && !s30 && !isTemplate;

                mIec103ExtPlatformExtractDefaultFilesTSMI.Available = accessible && extPlatform && !isTemplate;
                mIec103ExtPlatformExtractCustomizedFileTSMI.Available = accessible && extPlatform && !isTemplate;
                mIec103ExtPlatformRestartDeviceTSMI.Available = accessible && extPlatform && !isTemplate;
	            
				// Transfer mode turns off extract-all and turns on the extended-platform
				// operations, which are usable only in that mode.
				mExtractAllRecordsTSMI.Enabled = !transferMode;
                mExtractAllConfigurationsTSMI.Enabled = !transferMode;
                mIec103ExtPlatformExtractCustomizedFileTSMI.Enabled = transferMode;
                mIec103ExtPlatformExtractDefaultFilesTSMI.Enabled = transferMode;
                mIec103ExtPlatformRestartDeviceTSMI.Enabled = transferMode;

				// Log-off and supervise appear only for non-template devices with IEC103 CS
				// support; log-off stays disabled in transfer mode.
				mLogOffDeviceSeparatorTSMI.Visible = !isTemplate && d.IsIEC103CSSupported;
				mLogOffDeviceTSMI.Visible =           !isTemplate && d.IsIEC103CSSupported;
                mLogOffDeviceTSMI.Enabled = !transferMode;

				mSuperviseTSB.Available =  d.IsIEC103CSSupported && !isTemplate;
				mSuperviseTSMI.Available = d.IsIEC103CSSupported && !isTemplate;
                mSuperviseTSB.Enabled    = !transferMode;
                mSuperviseTSMI.Enabled   = !transferMode;
            }
        }
        #endregion
    }
}
