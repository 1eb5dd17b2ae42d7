/*
 * Handles serial connection nodes, including the S30 serial helper that inherits from this class.
 * It builds their tree-list element, moves the edit items to the serial modify command, and on
 * selection shows connect and disconnect for IEC103 devices. If the selection's proxy is an
 * Iec103S30SerialConnectionProxy, the method returns early and those items stay hidden. Each
 * override runs the base first, so the shared items exist and start hidden.
 */
using Studio.Data.Driver.Iec103;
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
    class SerialConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        public override String CompatibleType { get { return typeof(DataSerialConnection).ToString(); } }

        /// <summary>
        /// Returns null for an incompatible element. Otherwise the DataFacade proxy is cast to
        /// SerialConnectionProxy, which throws on another type, wired to the shared menu and
        /// toolbar with edit as the default item, and refreshed.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (this.IsCompatible(element))
            {
                SerialConnectionTLVElement tlvElement = new SerialConnectionTLVElement((SerialConnectionProxy)this.DataFacade.CreateProxy(element))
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

            // The generic NodeModify binding on the edit button is swapped for the serial-specific
            // command.
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);
            CommandManager.GetCommand("NodeModifySerialConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifySerialConnection")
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
            // This applies to IEC103 devices only. For example, an open connection enables
            // disconnect and disables connect, while a closed one on a device that allows
            // file-transfer operations leaves both disabled.
            if (connectionProxy != null && dataDevice != null && dataDevice.ProtocolType == (int)Studio.Data.Model.ProtocolTypeEnum.IEC103)
            {
                //IEC103 S30 connection proxy is different from IEC103 com connection proxy 
                //in that former is for showing connection condition only!
                if (connectionProxy is Iec103S30SerialConnectionProxy)
                    return;

                // These items are revealed only after the S30 proxy check, so that proxy type
                // keeps the hidden state from the base.
                mConnectTSMI.Available = true;
                mDisconnectTSMI.Available = true;

                if (connectionProxy.IsConnectionOpened)
                {
                    this.mConnectTSMI.Enabled = false;
                    this.mDisconnectTSMI.Enabled = true;
                }
                else
                {
                    this.mConnectTSMI.Enabled = !dataDevice.AllowFileTransferModeOperations;
                    this.mDisconnectTSMI.Enabled = false;
                }
            }
        }
    }
}
