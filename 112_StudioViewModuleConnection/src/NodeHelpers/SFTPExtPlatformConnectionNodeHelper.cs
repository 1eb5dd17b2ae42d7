/*
 * Handles SFTP ext-platform connection nodes: it builds their tree-list element, moves the edit
 * items to the SFTP ext-platform modify command, and adjusts the test items on selection. Its
 * selection rule inverts the base one: test is enabled only when the owning device allows
 * file-transfer mode operations. Because this runs after the base, its value is the one that
 * holds.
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
using System.Windows.Forms;


namespace Studio.View.Module.Connection.NodeHelpers
{
    public class SFTPExtPlatformConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        /// <summary>
        /// This is the full type name of DataSFTPExtPlatformConnection, which IsCompatible looks
        /// for in the element's TypeId.
        /// </summary>
        public override string CompatibleType => typeof(DataSFTPExtPlatformConnection).ToString();

        /// <summary>
        /// Returns null for an incompatible element. Otherwise the DataFacade proxy is cast to
        /// SFTPExtPlatformConnectionProxy, wired to the shared menu and toolbar with edit as the
        /// default item, and refreshed.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (IsCompatible(element))
            {
                SFTPExtPlatformConnectionTLVElement sftpExtPlatformConnectionTLVElement = new SFTPExtPlatformConnectionTLVElement((SFTPExtPlatformConnectionProxy)DataFacade.CreateProxy(element))
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip,
                    DefaultContextMenuItem = mEditTSMI,
                };
                sftpExtPlatformConnectionTLVElement.Refresh();

                return sftpExtPlatformConnectionTLVElement;
            }
            return null;
        }

        protected override void BuildToolBar()
        {
            base.BuildToolBar();

            // The generic NodeModify binding on the edit button is replaced by the SFTP
            // ext-platform command.
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);
            CommandManager.GetCommand("NodeModifySFTPExtPlatformConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifySFTPExtPlatformConnection")
                          .InvokerAdd(mEditTSMI);
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            // The rule applies only to compatible data, and the device must sit exactly three
            // parents above the connection; otherwise the test state set by the base stands.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                if (proxy.Data == null) { return; }
                if (proxy.Data.Parent == null) { return; }
                if (proxy.Data.Parent.Parent == null) { return; }
                if (proxy.Data.Parent.Parent.Parent == null) { return; }

                DataDevice dataDevice = proxy.Data.Parent.Parent.Parent as DataDevice;
                if (dataDevice == null) { return; }
                // Enabled only controls whether test can be clicked; the base still hides the test
                // items entirely when access or bridge initialization is missing.
                mTestTSB.Enabled = dataDevice.AllowFileTransferModeOperations;
                mTestTSMI.Enabled = dataDevice.AllowFileTransferModeOperations;
            }
        }
    }
}
