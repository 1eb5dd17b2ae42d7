using System.Globalization;
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Driver.Courier;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.Courier.Properties;
using Melrovex.Globalization;
using Studio.Security;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node Courier Events Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.EventsFolderNodeHelper: Inherits of this class
    /// -Studio.View.Controls.EventsViewer: User can see Event Records from the Device
    /// -Studio.Data.Model.Configuration: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierEventsFolderNodeHelper : EventsFolderNodeHelper
    {
        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // The numeric Courier protocol value is appended to the base key, formatted with
                // the invariant culture.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }

        #region Explorer Tree methods

        /// <see cref="Studio.View.Module.General.NodeHelper.EventsFolderNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            // The base Dispose runs in finally, so its cleanup happens even if removal or disposal
            // here throws.
            try
            {
                if (disposing)
                {
                    // Invokers are detached before the items are disposed, so the command never
                    // points at a disposed item.
                    CommandManager.GetCommand("DeviceCourierExtractEvents").InvokerRemove(mExtractEventsTSB);
                    CommandManager.GetCommand("DeviceCourierExtractEvents").InvokerRemove(mExtractEventsTSMI);

                    mExtractEventsTSB.Dispose();
                    mExtractEventsTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Makes the tool bar specific menu items referring to the node.
        /// </summary>
        protected override void BuildToolBar()
        {
            base.BuildToolBar();
            // The base builds the toolbar first; only then is its button bound to the Courier
            // extract command.
            CommandManager.GetCommand("DeviceCourierExtractEvents").InvokerAdd(mExtractEventsTSB);
        }

        /// <summary>
        /// Makes the context menu specific menu items referring to the node.
        /// </summary>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("DeviceCourierExtractEvents").InvokerAdd(mExtractEventsTSMI);
        }
        #endregion Explorer Tree methods


    }
}
