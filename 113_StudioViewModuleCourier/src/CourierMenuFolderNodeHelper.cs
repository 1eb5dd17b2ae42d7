using System.Globalization;

using Studio.View.Module.General.NodeHelper;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node Courier Menu Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.MenuTextFolderNodeHelper: Inherits of this class
    /// -Studio.View.Controls.MenuTextViewer: User can see MenuText from the Device
    /// -Studio.Data.Model.Configuration: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierMenuFolderNodeHelper : MenuTextFolderNodeHelper
    {
        /// <see cref="Studio.View.Module.General.NodeHelper.AbstractNodeHelper.CompatibleType"/>
        public override string CompatibleType
        {
            get
            {
                // Adds the Courier protocol number to the base compatible type, using the
                // invariant culture.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }
    }
}
