using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Folder types of the trash check: an inventory folder inside a local folder may be deleted.
    /// FileFolderEnum holds no local folder type, so LOCAL is numbered after it.
    /// </summary>
    public enum FolderType
    {
        INVENTORY = FileFolderEnum.Inventory,
        LOCAL = FileFolderEnum.XML_MCL + 1
    }
}
