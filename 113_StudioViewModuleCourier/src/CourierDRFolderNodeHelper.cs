using System.Globalization;
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Module.General.NodeHelper;
using Studio.Security;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node Courier Disturbance Record Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.DisturbancesFolderNodeHelper: Inherits of this class
    /// -Studio.View.Controls.DisturbancesViewer: User can see Disturbances Record from the Device
    /// -Studio.Data.Model.Configuration: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierDRFolderNodeHelper : DisturbancesFolderNodeHelper
    {
        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // The compatible type is the base value, a comma, then the numeric Courier
                // protocol value, formatted with the invariant culture so it never depends on
                // locale.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }

        #region Explorer tree methods

        /// <see cref="Studio.View.Module.General.NodeHelper.DisturbancesFolderNodeHelper.Dispose(bool)"/>
        protected override void Dispose(bool disposing)
        {
            // The base Dispose runs in finally, so the base class still cleans up even if removing
            // an invoker throws.
            try
            {
                if (disposing)
                {
                    // Both invokers are detached from the shared command here, before the base
                    // releases its items, so the command keeps no link to a disposed node.
                    CommandManager.GetCommand("DeviceCourierExtractDisturbances").InvokerRemove(mExtractDisturbancesTSB);
                    CommandManager.GetCommand("DeviceCourierExtractDisturbances").InvokerRemove(mExtractDisturbancesTSMI);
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
            // The toolbar button is wired only after the base has built the toolbar, because the
            // base is what creates the button.
            CommandManager.GetCommand("DeviceCourierExtractDisturbances").InvokerAdd(mExtractDisturbancesTSB);
        }

        /// <summary>
        /// Makes the context menu specific menu items referring to the node.
        /// </summary>
        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();
            CommandManager.GetCommand("DeviceCourierExtractDisturbances").InvokerAdd(mExtractDisturbancesTSMI);
        }

        /// <summary>
        /// OnSelectionChanged is called by the tree when its content has changed. This method is called after scanning to display the new node.
        /// </summary>
        /// <param name="proxy"></param>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The base runs first, so these settings override whatever the base set for the same
            // items.
            base.OnSelectionChanged(proxy);

            // Null or incompatible selections leave both items as they were.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool isAccessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool isEditMode = IsBridgeInitialized(proxy);

                DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();

                // With no parent device, the node is treated as not a template.
                bool isTemplate = false;
                if (dataDevice != null)
                {
                    isTemplate = dataDevice.IsTemplate;
                }

                // The button is shown only for an accessible element with an initialized bridge on
                // a device that is not a template.
                mExtractDisturbancesTSB.Available = isAccessible && isEditMode && !isTemplate;
                mExtractDisturbancesTSMI.Available = isAccessible && isEditMode && !isTemplate;
            }
        }

        #endregion Explorer tree methods
    }
}
