/*
 * Presents a device port proxy as a tree element with the localized "Interface" predecessor and
 * one interface icon for both collapsed and expanded states. Refresh marks the node hidden. When
 * the proxy wraps a DataDevicePort, Refresh also styles the node by its IsDefault flag.
 */
using System.Globalization;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.TLV.Elements.DevicePort
{
    public class DevicePortTLVElement : TLVElement
    {
        //--------------------------------------------------------------------------------------------
        // Construction
        //--------------------------------------------------------------------------------------------

        public DevicePortTLVElement(AbstractDevicePortProxy el)
            : base(el)
        {

        }

        //--------------------------------------------------------------------------------------------
        // Methods
        //--------------------------------------------------------------------------------------------

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("Interface");
        }

        public override void Refresh()
        {
            // Set before base.Refresh, so any value the base refresh assigns to IsHidden wins over
            // this one.
            this.IsHidden = true;

            base.Refresh();

            if (this.Data != null)
            {
                DataDevicePort dataDevicePort = this.Data.Data as DataDevicePort;

                if (dataDevicePort != null)
                {
                    // Default ports use the default font in black; other ports use italic in gray.
                    NodeFont = (dataDevicePort.IsDefault) ? DefaultViewFont : ItalicViewFont;
                    ForeColor = (dataDevicePort.IsDefault) ? System.Drawing.Color.Black : System.Drawing.Color.Gray;
                    // Replaces any tooltip from the base refresh with two lines: "TypeName: Name",
                    // then the localized "IsDefault", a colon and the localized "Yes" or "No".
                    ToolTip = string.Format(CultureInfo.InvariantCulture, "{0}: {1}\r\n{2}: {3}"
                                                                                        , this.Data.TypeName
                                                                                        , this.Data.Name
                                                                                        , Melrovex.Globalization.LanguageResources.GetString("IsDefault")
                                                                                        , (dataDevicePort.IsDefault) ? Melrovex.Globalization.LanguageResources.GetString("Yes") : Melrovex.Globalization.LanguageResources.GetString("No"));
                }
            }   
        }

        /// <summary>
        /// Port state changes only font and colour, never the icon.
        /// </summary>
        public override int IndexIcon
        {
            get
            {
                return Studio.Settings.AmosGuiIconIndex.Amos_Gui_Icon_Interface;
            }
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return Studio.Settings.AmosGuiIconIndex.Amos_Gui_Icon_Interface;
            }
        }
    }
}
