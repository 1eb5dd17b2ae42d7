/*
 * Orders the children of a node in the synchronisation tree, whose nodes carry CompareEntry tags.
 * Each comparison resolves both nodes to a real element: the main one, unless it is an
 * EmptyElement. Pairs that involve a file or connection folder go to CompareFolders, and all other
 * pairs go to a level-and-name rule. Folders are ranked by user-data flag, then folder kind, then
 * a fixed per-type index from GetFolderSortIndex, before falling back to name.
 */
using Studio.View.Module.General.TLV;
using Studio.View.Module.Systems.Managers.Compare;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Systems.TLV
{
    public class TLVSyncElementSorter : TLVElementSorter
    {
        public override int Compare(TLVElement x, TLVElement y)
        {
            // Both Tags must hold CompareEntry objects, as TLVSyncModel's CreateNode sets them;
            // any other Tag makes the member access below throw.
            var entryOne = (x.Tag as CompareEntry);
            var entryTwo = (y.Tag as CompareEntry);

            // An entry with an EmptyElement on the main side is sorted by its compared-side
            // element's name and level instead.
            IElement elementOne = (entryOne.MainElement is EmptyElement) ? entryOne.ComparedElement : entryOne.MainElement;
            IElement elementTwo = (entryTwo.MainElement is EmptyElement) ? entryTwo.ComparedElement : entryTwo.MainElement;

            // A folder on either side is handled inside CompareFolders, so both argument orders
            // agree.
            if (elementOne is DataFileFolder || elementOne is DataConnectionFolder || elementTwo is DataFileFolder || elementTwo is DataConnectionFolder)
            {
                return CompareFolders(elementOne, elementTwo);
            }

            return Compare(elementOne, elementTwo);
        }

        /// <summary>
        /// Same level sorts by name, except a user data folder on the right sorts before x.
        /// Otherwise the result follows only the other element's level: System to Bay give 1,
        /// Element gives -1, anything else 0.
        /// </summary>
        private int Compare(IElement element, IElement otherElement)
        {
            int compareRes = 0;

            if (otherElement.Level == element.Level)
            {
                if ((otherElement is DataFileFolder) && ((DataFileFolder)otherElement).IsUserDataFolder)
                {
                    compareRes = -1;
                }
                else
                {
                    // Names compare as strings, not numbers; for example, "Bay 10" sorts before
                    // "Bay 2" because '1' comes before '2'.
                    compareRes = element.Name.CompareTo(otherElement.Name);
                }
            }
            else if (otherElement.Level == SystemStructureLevelEnum.System)
            {
                compareRes = 1;
            }
            else if (otherElement.Level == SystemStructureLevelEnum.Substation)
            {
                compareRes = 1;
            }
            else if (otherElement.Level == SystemStructureLevelEnum.VoltageLevel)
            {
                compareRes = 1;
            }
            else if (otherElement.Level == SystemStructureLevelEnum.Bay)
            {
                compareRes = 1;
            }
            else if (otherElement.Level == SystemStructureLevelEnum.Element)
            {
                compareRes = -1;
            }
            return compareRes;
        }

        /// <summary>
        /// Precedence runs as follows. A user data folder sorts after anything that is not one, and
        /// a connection folder sorts before a file folder. A file folder sorts before a non-folder
        /// element, and two file folders order by GetFolderSortIndex. Every other pair, such as two
        /// connection folders or a connection folder and a plain element, orders by name.
        /// </summary>
        private int CompareFolders(IElement x, IElement y)
        {
            DataFileFolder folderX = x as DataFileFolder;
            DataFileFolder folderY = y as DataFileFolder;

            bool isXFolder = (folderX != null);
            bool isXUserFolder = isXFolder && folderX.IsUserDataFolder;
            bool isXConnectionFolder = (x is DataConnectionFolder);
            bool isYFolder = (folderY != null);
            bool isYUserFolder = isYFolder && folderY.IsUserDataFolder;
            bool isYConnectionFolder = (y is DataConnectionFolder);

            if (isXUserFolder && !isYUserFolder)
            {
                return 1;
            }
            else if (!isXUserFolder && isYUserFolder)
            {
                return -1;
            }
            else if (isXFolder && isYConnectionFolder)
            {
                return 1;
            }
            else if (isXConnectionFolder && isYFolder)
            {
                return -1;
            }
            else if (isXFolder && !isYFolder)
            {
                return -1;
            }
            else if (!isXFolder && isYFolder)
            {
                return 1;
            }
            else if (isXFolder && isYFolder && GetFolderSortIndex(folderX) != GetFolderSortIndex(folderY))
            {
                // Example: Settings (30) against Firmware (90) returns -60, which puts Settings
                // first. Equal indices, such as Settings and CommonConfig, fall through to the
                // name comparison.
                return GetFolderSortIndex(folderX) - GetFolderSortIndex(folderY);
            }

            return x.Name.CompareTo(y.Name);
        }

        /// <summary>
        /// Lower indices sort earlier. Types that share an index then sort by name, and a type
        /// without a case gets 50, the same as ModbusMaps.
        /// </summary>
        private int GetFolderSortIndex(DataFileFolder folder)
        {
            switch ((FileFolderEnum)folder.FolderTypeId)
            {
                case FileFolderEnum.UserDataFiles:
                    return 10;
                case FileFolderEnum.Firmware:
                    return 90;
                case FileFolderEnum.Eod:
                    return 80;
                case FileFolderEnum.Settings:
                    return 30;
                case FileFolderEnum.ModbusMaps:
                    return 50;
                case FileFolderEnum.EcfInterface:
                    return 40;
                case FileFolderEnum.CommonConfig:
                    return 30;
                case FileFolderEnum.Report:
                    return 80;
                case FileFolderEnum.Logical:
                    return 60;
                case FileFolderEnum.IEC61850:
                    return 70;
                case FileFolderEnum.MenuTemplates:
                    return 65;
                case FileFolderEnum.IEC61850Extended:
                    return 100;
                case FileFolderEnum.LogicConfig:
                    return 110;
                case FileFolderEnum.AnalogConfig:
                    return 120;
                case FileFolderEnum.CommunicationMatrix:
                    return 130;
                case FileFolderEnum.Scripts:
                    return 140;
                case FileFolderEnum.Inventory:
                    return 100;
                case FileFolderEnum.Documentation:
                    return 100;
                default:
                    return 50;
            }
        }
    }
}
