/*
 * Handles serial ext-platform connection nodes: it builds their tree-list element, moves the edit
 * items to the serial ext-platform modify command, and adjusts the test items on selection. As in
 * the SFTP helper, test is enabled only when the owning device allows file-transfer mode
 * operations, which reverses the state the base has just set.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Library;
using Studio.View.Module.Connection.NodeHelper;
using Studio.View.Module.Connection.TLV.Elements;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using System;
using System.Windows.Forms;

namespace Studio.View.Module.Connection.NodeHelpers
{
    public class SerialExtPlatformConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        /// <summary>
        /// This is the full type name of DataSerialExtPlatformConnection, which IsCompatible looks
        /// for in the element's TypeId.
        /// </summary>
        public override String CompatibleType { get { return typeof(DataSerialExtPlatformConnection).ToString(); } }

        /// <summary>
        /// Returns null for an incompatible element. Otherwise the DataFacade proxy is cast to
        /// SerialExtPlatformConnectionProxy, wired to the shared menu and toolbar with edit as the
        /// default item, and refreshed.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (this.IsCompatible(element))
            {
                SerialExtPlatformConnectionTLVElement tlvElement = new SerialExtPlatformConnectionTLVElement((SerialExtPlatformConnectionProxy)this.DataFacade.CreateProxy(element))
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

            // The edit button moves from the generic NodeModify command to the serial ext-platform
            // one.
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);
            CommandManager.GetCommand("NodeModifySerialExtPlatformConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifySerialExtPlatformConnection")
                          .InvokerAdd(mEditTSMI);
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            // The rule applies only to compatible data, and the device must be exactly three
            // parents above the connection; otherwise the base test state is kept.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                if (proxy.Data == null) { return; }
                if (proxy.Data.Parent == null) { return; }
                if (proxy.Data.Parent.Parent == null) { return; }
                if (proxy.Data.Parent.Parent.Parent == null) { return; }

                DataDevice dataDevice = proxy.Data.Parent.Parent.Parent as DataDevice;
                if (dataDevice == null) { return; }
                // For example, a device that allows file-transfer operations enables test here,
                // while the base had just disabled it.
                mTestTSB.Enabled = dataDevice.AllowFileTransferModeOperations;
                mTestTSMI.Enabled = dataDevice.AllowFileTransferModeOperations;
            }
        }
    }
}
