/*
 * Maps node conditions to drawing resources for the tree controls: an active flag or a
 * DataModelStateEnum value becomes a text brush, a state becomes a localized tooltip string, and
 * an IconType becomes a bitmap from the project resources. All members are static and keep no
 * state. ExtendedNodeStateIcon picks its icons through GetIcon, while ExtendedNodeTextBox uses the
 * brush helpers while painting and the tooltip helper on hover.
 */
using System.Drawing;
using TORVATRA.Driver.Abstract;

namespace TORVATRA.TLV.ExtendedControls
{
    internal class ControlHelper
    {
        #region Enumeration

        /// <summary>
        /// Icon choices read by GetIcon; ItemOpened and ItemClosed resolve to the same image.
        /// </summary>
        public enum IconType
        {
            CategoryOpened,
            CategoryClosed,
            ItemOpened,
            ItemClosed,
            SubItem,
            ItemWarrning,
        }
        #endregion

        #region Static Methods

        /// <summary>
        /// Active nodes draw in the normal control text colour, inactive ones in the system gray
        /// text colour.
        /// </summary>
        public static Brush GetTextBrush(bool isActive)
        {
            if (isActive)
            {
                return SystemBrushes.ControlText;
            }

            return SystemBrushes.GrayText;
        }

        /// <summary>
        /// Colour-codes text by data model state: Actual is green, OutOfDate orange, and
        /// CannotBeInstalled and Incompatible gray. NotInstalled, Corrupted and any other value use
        /// the normal control text colour. The system brushes are shared instances, while the
        /// coloured ones are new SolidBrush objects on every call.
        /// </summary>
        public static Brush GetTextBrushFromDataModelState(DataModelStateEnum state)
        {
            switch (state)
            {
                case DataModelStateEnum.Actual:
                    return new SolidBrush(Color.Green);
                case DataModelStateEnum.NotInstalled:
                    return SystemBrushes.ControlText;
                case DataModelStateEnum.CannotBeInstalled:
                case DataModelStateEnum.Incompatible:
                    return new SolidBrush(Color.Gray);
                case DataModelStateEnum.OutOfDate:
                    return new SolidBrush(Color.Orange);
                default:
                    return SystemBrushes.ControlText;
            }
        }

        /// <summary>
        /// Looks up localized text for a state by resource key. Incompatible and any unlisted state
        /// get an empty string; for Incompatible, ExtendedNodeTextBox.GetToolTip reads the node's
        /// own message instead of calling this method.
        /// </summary>
        public static string GetToolTipTextFromDataModelState(DataModelStateEnum state)
        {
            switch (state)
            {
                case DataModelStateEnum.Actual:
                    return Melrovex.Globalization.LanguageResources.GetString("Actual");
                case DataModelStateEnum.CannotBeInstalled:
                    return Melrovex.Globalization.LanguageResources.GetString("CannotBeInstalled");
                case DataModelStateEnum.NotInstalled:
                    return Melrovex.Globalization.LanguageResources.GetString("NotInstalled");
                case DataModelStateEnum.OutOfDate:
                    return Melrovex.Globalization.LanguageResources.GetString("OutOfDate");
                case DataModelStateEnum.Corrupted:
                    return Melrovex.Globalization.LanguageResources.GetString("CorruptedDataModelsFiles");
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Unknown IconType values fall back to the plain item image.
        /// </summary>
        public static Image GetIcon(IconType type)
        {
            Image retVal = null;
            switch (type)
            {
                case IconType.CategoryClosed:
                    retVal = TORVATRA.Properties.Resources.closedfolder;
                    break;
                case IconType.CategoryOpened:
                    retVal = TORVATRA.Properties.Resources.openedfolder;
                    Color transpcat = ((Bitmap)retVal).GetPixel(0, 0);
                    break;
                case IconType.ItemClosed:
                    retVal = TORVATRA.Properties.Resources.item;
                    break;
                case IconType.ItemOpened:
                    retVal = TORVATRA.Properties.Resources.item;
                    break;
                case IconType.SubItem:
                    retVal = TORVATRA.Properties.Resources.subitem;
                    break;
                case IconType.ItemWarrning:
                    retVal = TORVATRA.Properties.Resources.item_warning;
                    break;
                default:
                    retVal = TORVATRA.Properties.Resources.item;
                    break;

            }

            return retVal;
        }
        #endregion
    }
}
