/*
 * Handles Ethernet connection nodes: it builds their tree-list element, moves the edit items to
 * the Ethernet modify command, and on selection shows connect and disconnect for IEC103 devices.
 * Each override calls the base first, so the shared items already exist and the base has hidden
 * connect and disconnect before this class decides on them.
 */
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Library;
using Studio.View.Module.Connection.TLV.Elements.Connection;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using System;
using System.Windows.Forms;

namespace Studio.View.Module.Connection.NodeHelper
{
    class EthernetConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        /// <summary>
        /// This is the full type name of DataEthernetConnection; IsCompatible matches any element
        /// whose TypeId contains it.
        /// </summary>
        public override String CompatibleType { get { return typeof(DataEthernetConnection).ToString(); } }

        /// <summary>
        /// Returns null for an incompatible element. Otherwise it asks DataFacade for a proxy and
        /// casts it to EthernetConnectionProxy, which throws if another proxy type comes back. It
        /// then wires the shared context menu and toolbar, with edit as the default item, and
        /// refreshes once.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (this.IsCompatible(element))
            {
                EthernetConnectionTLVElement tlvElement = new EthernetConnectionTLVElement((EthernetConnectionProxy)this.DataFacade.CreateProxy(element))
                {
                    Menu = this.NodeContextMenu,
                    Toolbar = this.NodeToolStrip,
                    DefaultContextMenuItem = this.mEditTSMI,
                };
                tlvElement.Refresh();

                return tlvElement;
            }
            return null;
        }

        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            // The generic NodeModify binding added by the base is swapped for the
            // Ethernet-specific command.
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);

            CommandManager.GetCommand("NodeModifyEthernetConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifyEthernetConnection")
                          .InvokerAdd(mEditTSMI);
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy == null)
            {
                return;
            }
            IConnectionProxy connectionProxy = proxy as IConnectionProxy;
            DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();

            // Only IEC103 devices get connect and disconnect; for any other protocol they stay
            // hidden as the base left them.
            if (connectionProxy != null && dataDevice != null && dataDevice.ProtocolType == (int)Studio.Data.Model.ProtocolTypeEnum.IEC103)
            {
                mConnectTSMI.Available = true;
                mDisconnectTSMI.Available = true;

                // At most one of the two is enabled. For example, a closed connection on a device
                // that allows file-transfer operations leaves both disabled.
                if (connectionProxy.IsConnectionOpened)
                {
                    this.mConnectTSMI.Enabled = false;
                    this.mDisconnectTSMI.Enabled = true;
                }
                else
                {
                    mConnectTSMI.Enabled = !dataDevice.AllowFileTransferModeOperations;
                    this.mDisconnectTSMI.Enabled = false;
                }
            }
        }
    }
}
