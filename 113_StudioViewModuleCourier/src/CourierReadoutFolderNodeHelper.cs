using System.Globalization;

using Studio.View.Module.General.NodeHelper;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Node Helper for Courier Readout Folder
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment for Readout Folder
    /// Collaborations:
    /// -Studio.View.Control.ExplorerTree.DataTree: Provides the context
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierReadoutFolderNodeHelper : ReadoutFolderNodeHelper
    {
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
