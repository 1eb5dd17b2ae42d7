/*
 * Adds five items to the context menu of the IEC103 log table folder for extracting event records,
 * and binds each item to a device command. On selection the items are shown when the parent
 * device's model and type are supported; the ground-fault item also needs the log folder proxy to
 * report ground event support. They are enabled only outside file transfer mode and template mode.
 * BulidContextMenu creates the items, which the language and selection handlers then use, and
 * CreateTLVElement wraps matching elements for display.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Facade;
using Studio.Data.Driver.Iec103;

using Studio.Infrastructure;
using Studio.Settings;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;
using Studio.View.Library;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

namespace Studio.View.Module.IEC103
{
    public class IEC103LogFolderNodeHelper : AbstractFileFolderNodeHelper
    {
        /// <summary>
        /// Created in BulidContextMenu; the language and selection handlers dereference them and
        /// assume the menu is already built.
        /// </summary>
        private ToolStripMenuItem mDeviceTSIExctractOverloadEvents;
        private ToolStripMenuItem mDeviceTSIExctractGroundEvents;
        private ToolStripMenuItem mDeviceTSIExctractOperateEvents;
        private ToolStripMenuItem mDeviceTSIExctractDiagnosticEvents;
        private ToolStripMenuItem mDeviceTSIExctractMonitorEvents;

               #region Public properties

        public override string CompatibleType
        {
            get
            {
                string s = base.CompatibleType;
                // Appends the log table service type as a 16-bit number and the CS103 category as
                // a byte to the base key, using invariant culture.
                s = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, (UInt16)Iec103DataServiceType.LogTable, (byte)Iec103DataServiceCategory.CS103);
                return s;
            }
        }

        #endregion 

        #region Public methods

        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the proxy is not an Iec103LogFolderProxy.
            Iec103LogFolderProxy proxy = (DataFacade.CreateProxy(element) as Iec103LogFolderProxy);
            if (proxy != null)
            {
                IEC103LogFolderTLVElement elt = new IEC103LogFolderTLVElement(proxy)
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

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            mDeviceTSIExctractDiagnosticEvents = new System.Windows.Forms.ToolStripMenuItem();
            mDeviceTSIExctractGroundEvents = new System.Windows.Forms.ToolStripMenuItem();
            mDeviceTSIExctractMonitorEvents = new System.Windows.Forms.ToolStripMenuItem();
            mDeviceTSIExctractOperateEvents = new System.Windows.Forms.ToolStripMenuItem();
            mDeviceTSIExctractOverloadEvents = new System.Windows.Forms.ToolStripMenuItem();
            // The five items go into the custom section of the menu in the order listed here.
            this.InsertCustomItemsIntoContextMenu( new ToolStripItem[] {
                mDeviceTSIExctractDiagnosticEvents,
                mDeviceTSIExctractGroundEvents,
                mDeviceTSIExctractMonitorEvents,
                mDeviceTSIExctractOperateEvents,
                mDeviceTSIExctractOverloadEvents});

            mDeviceTSIExctractDiagnosticEvents.Name = "mDeviceTSIExctractDiagnosticEvents";
            mDeviceTSIExctractDiagnosticEvents.Text = LanguageResources.GetString("ExtractDiagnosticRecords");
            mDeviceTSIExctractDiagnosticEvents.Image = Properties.Resources.DownloadHS;

            mDeviceTSIExctractGroundEvents.Name = "mDeviceTSIExctractGroundEvents";
            mDeviceTSIExctractGroundEvents.Text = LanguageResources.GetString("ExtractGroundFaultRecords");
            mDeviceTSIExctractGroundEvents.Image = Properties.Resources.DownloadHS;

            mDeviceTSIExctractMonitorEvents.Name = "mDeviceTSIExctractMonitorEvents";
            mDeviceTSIExctractMonitorEvents.Text = LanguageResources.GetString("ExtractMonitoringSignalRecords");
            mDeviceTSIExctractMonitorEvents.Image = Properties.Resources.DownloadHS;

            mDeviceTSIExctractOperateEvents.Name = "mDeviceTSIExctractOperateEvents";
            mDeviceTSIExctractOperateEvents.Text = LanguageResources.GetString("ExtractOperatingCurrentDataRecords");
            mDeviceTSIExctractOperateEvents.Image = Properties.Resources.DownloadHS;

            mDeviceTSIExctractOverloadEvents.Name = "mDeviceTSIExctractOverloadEvents";
            mDeviceTSIExctractOverloadEvents.Text = LanguageResources.GetString("ExtractOverloadRecords");
            mDeviceTSIExctractOverloadEvents.Image = Properties.Resources.DownloadHS;
                        
            // Binds each item to its command, so invoking the item runs the matching extraction
            // command.
            CommandManager.GetCommand("DeviceExctractDiagnosticEvents").InvokerAdd(mDeviceTSIExctractDiagnosticEvents);
            CommandManager.GetCommand("DeviceExctractGroundEvents").InvokerAdd(mDeviceTSIExctractGroundEvents);
            CommandManager.GetCommand("DeviceExctractMonitorEvents").InvokerAdd(mDeviceTSIExctractMonitorEvents);
            CommandManager.GetCommand("DeviceExctractOperateEvents").InvokerAdd(mDeviceTSIExctractOperateEvents);
            CommandManager.GetCommand("DeviceExctractOverloadEvents").InvokerAdd(mDeviceTSIExctractOverloadEvents);
        }

		/// <summary>
		/// Repeats the labels set in BulidContextMenu; the two places must be kept in step.
		/// </summary>
		protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            mDeviceTSIExctractDiagnosticEvents.Text = LanguageResources.GetString("ExtractDiagnosticRecords");
            mDeviceTSIExctractGroundEvents.Text = LanguageResources.GetString("ExtractGroundFaultRecords");
            mDeviceTSIExctractMonitorEvents.Text = LanguageResources.GetString("ExtractMonitoringSignalRecords");
            mDeviceTSIExctractOperateEvents.Text = LanguageResources.GetString("ExtractOperatingCurrentDataRecords");
            mDeviceTSIExctractOverloadEvents.Text = LanguageResources.GetString("ExtractOverloadRecords");
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // For an incompatible or null selection, the states set by the base call are left
            // unchanged.
            if (proxy != null && this.IsCompatible(proxy.Data))
            {
                // When there is no parent device or device proxy, the items stay available and
                // only transfer mode can disable them.
                bool modelSupportOk = true;
                bool groundEventSupported = false;
                bool transferMode = false;
                bool templateMode = false;

                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null)
                {
                    transferMode = device.AllowFileTransferModeOperations;

                    // Transfer mode is read before this lookup, so it applies even when the device
                    // has no proxy.
                    IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;

                    if (deviceProxy != null)
                    {
                        modelSupportOk = (deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported);

                        // Ground event support is checked only for supported models; otherwise it
                        // stays false.
                        if (modelSupportOk)
                        {
                            Iec103LogFolderProxy logFolderProxy = proxy as Iec103LogFolderProxy;
                            if (logFolderProxy != null)
                                groundEventSupported = logFolderProxy.IsGroundEventSupported;
                        }

                        // Template mode is read only when a device proxy exists; otherwise it
                        // stays false.
                        templateMode = device.IsTemplate;
                    }
                }

                mDeviceTSIExctractDiagnosticEvents.Available = modelSupportOk;
                // The ground-fault item needs both model support and ground event support; the
                // other four need model support only.
                mDeviceTSIExctractGroundEvents.Available =  modelSupportOk && groundEventSupported;
                mDeviceTSIExctractMonitorEvents.Available = modelSupportOk;
                mDeviceTSIExctractOperateEvents.Available = modelSupportOk;
                mDeviceTSIExctractOverloadEvents.Available = modelSupportOk;

                // Two passes compute enabled as not in transfer mode and not a template. For
                // example, transfer mode off on a template gives true after the first pass and
                // false after the second.
                mDeviceTSIExctractDiagnosticEvents.Enabled = !transferMode;
                mDeviceTSIExctractGroundEvents.Enabled = !transferMode;
                mDeviceTSIExctractMonitorEvents.Enabled = !transferMode;
                mDeviceTSIExctractOperateEvents.Enabled = !transferMode;
                mDeviceTSIExctractOverloadEvents.Enabled = !transferMode;

                mDeviceTSIExctractDiagnosticEvents.Enabled = mDeviceTSIExctractDiagnosticEvents.Enabled && !(templateMode);
                mDeviceTSIExctractGroundEvents.Enabled = mDeviceTSIExctractGroundEvents.Enabled && !(templateMode);
                mDeviceTSIExctractMonitorEvents.Enabled = mDeviceTSIExctractMonitorEvents.Enabled && !(templateMode);
                mDeviceTSIExctractOperateEvents.Enabled = mDeviceTSIExctractOperateEvents.Enabled && !(templateMode);
                mDeviceTSIExctractOverloadEvents.Enabled = mDeviceTSIExctractOverloadEvents.Enabled && !(templateMode);
            }
        }
    }
}
