using System.Globalization;

using Studio.View.Module.General.NodeHelper;

namespace Studio.View.Module.Courier
{
    ///<summary>
    /// Class helper of node IEC61850 Ed2 Folder for Courier
    ///</summary>
    ///<remarks>
    /// Responsabilities:
    /// - Provide specific comportment to the corresponding node in the Explorer Tree
    ///
    /// Collaborations:
    /// -Studio.View.Library.ExplorerTree: Contains the node
    /// -Studio.View.Module.General.NodeHelper.IEC61850Ed2FolderNodeHelper: Inherits of this class
    /// -Studio.Data.Model: Use methods and property of this class
    /// -Studio.Data.Driver.Courier: Data Layer for Courier
    ///</remarks>
    public class CourierIEC61850Ed2FolderNodeHelper : IEC61850Ed2FolderNodeHelper
    {
        #region Properties

        /// <summary>
        /// Gets the compatible type of the node
        /// </summary>
        public override string CompatibleType
        {
            get
            {
                // The base compatible type gets the numeric Courier protocol value appended after
                // a comma, formatted with the invariant culture so the key does not vary with the
                // user's locale.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, (int)Studio.Data.Model.ProtocolTypeEnum.Courier);
            }
        }

        #endregion Properties
    }
}
