/*
 * Handles modem connection nodes: it builds their tree-list element, moves the edit items to the
 * modem modify command, and on selection reveals dial, hang-up and their separator. Dial and
 * hang-up state comes from the proxy's open state together with IsModemConnectionEstablished. The
 * edit state set here replaces the one the base derived from IsConnectionOpened alone.
 */
using Studio.Data.Library;
using Studio.Data.Model;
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
    class ModemConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        public override String CompatibleType { get { return typeof(DataModemConnection).ToString(); } }

        /// <summary>
        /// Returns null for an incompatible element. Otherwise the DataFacade proxy is cast to
        /// ModemConnectionProxy, which throws on another type, wired to the shared menu and toolbar
        /// with edit as the default item, and refreshed.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (this.IsCompatible(element))
            {
                ModemConnectionTLVElement tlvElement = new ModemConnectionTLVElement((ModemConnectionProxy)this.DataFacade.CreateProxy(element))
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

            // The base's generic NodeModify binding on the edit button is replaced by the
            // modem-specific command.
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);
            CommandManager.GetCommand("NodeModifyModemConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifyModemConnection")
                          .InvokerAdd(mEditTSMI);
        }

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy == null)
            {
                return;
            }
            // If the proxy is not a ModemConnectionProxy, dial, hang-up and the separator stay
            // hidden as the base set them.
            ModemConnectionProxy connectionProxy = proxy as ModemConnectionProxy;

            if (connectionProxy != null)
            {
                mDialTSMI.Available = true;
                mHangUpTSMI.Available = true;
                mSecondSeparatorTSMI.Available = true;

                // The link counts as busy if the connection is open or the modem reports an
                // established connection; then only hang-up is enabled and edit is disabled.
                // Because this runs after the base, it overrides the base's edit Enabled state but
                // leaves the base's tooltip as it is.
                if (connectionProxy.IsConnectionOpened || connectionProxy.IsModemConnectionEstablished())
                {
                    this.mDialTSMI.Enabled = false;
                    this.mHangUpTSMI.Enabled = true;
                    this.mEditTSMI.Enabled = false;
                    this.mEditTSB.Enabled = false;
                }
                else
                {
                    this.mDialTSMI.Enabled = true;
                    this.mHangUpTSMI.Enabled = false;
                    this.mEditTSMI.Enabled = true;
                    this.mEditTSB.Enabled = true;
                }
            }
        }
    }
}
