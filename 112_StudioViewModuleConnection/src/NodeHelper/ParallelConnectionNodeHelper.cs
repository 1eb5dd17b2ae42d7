/*
 * Handles parallel connection nodes: it builds their tree-list element and moves the edit button
 * and menu item from the generic modify command to the parallel one. With no selection override,
 * connect, disconnect, dial and hang-up stay hidden as the base leaves them.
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
    class ParallelConnectionNodeHelper : AbstractConnectionNodeHelper
    {
        public override String CompatibleType { get { return typeof(DataParallelConnection).ToString(); } }

        /// <summary>
        /// Returns null for an incompatible element. Otherwise the DataFacade proxy is cast to
        /// ParallelConnectionProxy, wired to the shared menu and toolbar with edit as the default
        /// item, and refreshed once.
        /// </summary>
        public override TLVElement CreateTLVElement(IElement element)
        {
            if (this.IsCompatible(element))
            {
                ParallelConnectionTLVElement tlvElement = new ParallelConnectionTLVElement((ParallelConnectionProxy)this.DataFacade.CreateProxy(element))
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
            // The base runs first because it creates mEditTSB with the NodeModify binding that is
            // replaced below.
            base.BuildToolBar();

            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSB);
            CommandManager.GetCommand("NodeModifyParallelConnection")
                          .InvokerAdd(mEditTSB);
        }

        protected override void BulidContextMenu()
        {
            // The context menu's edit item is rebound the same way.
            base.BulidContextMenu();
            CommandManager.GetCommand("NodeModify")
                          .InvokerRemove(mEditTSMI);
            CommandManager.GetCommand("NodeModifyParallelConnection")
                          .InvokerAdd(mEditTSMI);
        }
    }
}
