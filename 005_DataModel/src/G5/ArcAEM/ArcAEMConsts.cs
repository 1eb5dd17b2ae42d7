/*
 * Index tables for ARC AEM data: ArcAEMConfiFieldIndex numbers the configuration fields, and
 * ArcAEMConsts fixes slot positions in the protocol data and entry positions in its index.
 */
using VelraBex.Common.DataTypes;

namespace DataModel.G5.ArcAEM
{
    public enum ArcAEMConfiFieldIndex
    {
        Index,
        AddressId,
        SoftwareVersion,
        Channels,
        Type,
        GroupL,
        GroupI,
        Scheme,
        OptionGroup,

        // Fields as the protection script orders the command columns.
        Cmd = 5,
        /// <summary>
        /// Cmd, HoldTime and Group take 5, 6 and 7, the same values as GroupL, GroupI and Scheme,
        /// so a value of this enum alone cannot tell the two orderings apart.
        /// </summary>
        HoldTime = 6,
        Group = 7,
    }

    public static class ArcAEMConsts
    {
        public const int INDEX_AEM_PROTOCOL__CONFIG_TAG = 0;
        public const int INDEX_AEM_PROTOCOL__MAP = 1;
        public const int INDEX_AEM_PROTOCOL__CONFIG_A = 2;
        public const int INDEX_AEM_PROTOCOL__CONFIG_B = 3;
        public const int INDEX_AEM_PROTOCOL__CONFIG_C = 4;
        public const int INDEX_AEM_PROTOCOL__CONFIG_D = 5;
        public const int INDEX_AEM_PROTOCOL__CONFIG_EDITOR = 6;
        /// <summary>
        /// Item lists begin at slot 7, after the tag, the map, configs A to D and the editor in
        /// slots 0 to 6.
        /// </summary>
        public const int INDEX_AEM_PROTOCOL__FIRST_ITEM_LIST = 7;

        /// <summary>
        /// These indices count from 0 again; they are a separate numbering from the slot constants
        /// above.
        /// </summary>
        public const int INDEX_AEM_PROTOCOL__INDEX__DEVICES = 0;
        public const int INDEX_AEM_PROTOCOL__INDEX__GROUPS = 1;
        public const int INDEX_AEM_PROTOCOL__INDEX__LOCATIONS = 2;

    }
}
