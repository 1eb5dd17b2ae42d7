using System.Globalization;

using Studio.View.Module.General.NodeHelper;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node IEC61850 Folder for Courier
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.IEC61850FolderNodeHelper: Inherits of this class
    /// -Studio.Data.Model: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierIEC61850FolderNodeHelper : IEC61850FolderNodeHelper
    {
        /// <summary>
        /// Adds the Courier protocol number to the base compatible type, so this helper only
        /// matches IEC61850 folders that belong to Courier devices.
        /// </summary>
        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }
    }
}
