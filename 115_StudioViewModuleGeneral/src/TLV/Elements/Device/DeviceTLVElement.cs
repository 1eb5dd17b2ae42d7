/*
 * Presents a device proxy as a tree element whose predecessor text, colour, tooltip and icon
 * depend on the wrapped DataDevice. Templates are labelled "Template", keep the colour and tooltip
 * from the base refresh and get the template icon. Other devices are coloured and iconed by
 * whether the proxy reports both type and model as supported. The icon also separates S30 devices
 * and file-transfer-mode devices, and the expanded icon always equals the collapsed one.
 */
using System.Globalization;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Settings;

namespace Studio.View.Module.General.TLV.Elements.Device
{
    public class DeviceTLVElement : TLVElement
    {
        //--------------------------------------------------------------------------------------------
        // Construction
        //--------------------------------------------------------------------------------------------

        public DeviceTLVElement(IDeviceProxy el)
            : base(el)
        {

        }

        //--------------------------------------------------------------------------------------------
        // Methods
        //--------------------------------------------------------------------------------------------

        protected override string GetPredecessor()
        {
            // Falls through to "Device" when the data is not an IDeviceProxy, when its Data is not
            // a DataDevice, or when the device is not a template.
            IDeviceProxy proxy = this.Data as IDeviceProxy;

            if (proxy != null)
            {
                if ((proxy.Data as DataDevice) != null)
                {
                    if ((proxy.Data as DataDevice).IsTemplate == true)
                    {
                        return LanguageResources.GetString("Template");
                    }
                }
            }

            return LanguageResources.GetString("Device"); 
        }

        /// <summary>
        /// refresh
        /// </summary>
        public override void Refresh()
        {
            base.Refresh();

            IDeviceProxy proxy = this.Data as IDeviceProxy;

            if (proxy != null)
            {
                if ((proxy.Data as DataDevice) != null)
                {
                    if ((proxy.Data as DataDevice).IsTemplate == true)
                    {
                        // Templates stop here, so they keep the colour and tooltip set by
                        // base.Refresh and get no supported line.
                        return;
                    }
                }

                // Black only when both type and model are supported; one unsupported flag is
                // enough for gray.
                ForeColor = ((proxy.IsTypeSupported == true) && (proxy.IsModelSupported == true)) ? System.Drawing.Color.Black : System.Drawing.Color.Gray;
                // Appends rather than replaces. For a device with an unsupported model, the
                // tooltip gains a new line with the localized "Supported", a colon and the
                // localized "No".
                ToolTip += string.Format(CultureInfo.InvariantCulture, "\r\n{0}: {1}", LanguageResources.GetString("Supported"), LanguageResources.GetString((proxy.IsTypeSupported == true && proxy.IsModelSupported == true) ? "Yes" : "No"));
            }
        }

        public override int IndexIcon
        {
            get 
            {
                IDeviceProxy proxy = this.Data as IDeviceProxy;

                if (proxy != null)
                {
                    DataDevice deviceData = proxy.Data as DataDevice;

                    if (deviceData != null)
                    {
                        // Checked before IsTemplate, so an S30 device that is also a template gets
                        // the S30 icon.
                        if (deviceData.IsS30Device == true)
                        {
                            return AmosGuiIconIndex.Amos_Gui_Icon_DeviceS30Protocol;
                        }

                        if (deviceData.IsTemplate == true)
                        {
                            return AmosGuiIconIndex.Amos_Gui_Icon_DeviceTemplate;
                        }

                        // Example: with file-transfer mode on, a supported type and an unsupported
                        // model, the result is DeviceRedirect; with both supported it is
                        // DeviceRedirectEnabled. Without file-transfer mode the same two cases
                        // give DeviceNormal and DeviceNormalEnabled.
                        if (deviceData.AllowFileTransferModeOperations == true)
                        {
                            if ((proxy.IsTypeSupported == false) || (proxy.IsModelSupported == false))
                            {
                                return AmosGuiIconIndex.Amos_Gui_Icon_DeviceRedirect;
                            }

                            return AmosGuiIconIndex.Amos_Gui_Icon_DeviceRedirectEnabled;
                        }
                        else
                        {
                            if ((proxy.IsTypeSupported == false) || (proxy.IsModelSupported == false))
                            {
                                return AmosGuiIconIndex.Amos_Gui_Icon_DeviceNormal;
                            }

                            return AmosGuiIconIndex.Amos_Gui_Icon_DeviceNormalEnabled;
                        }
                    }
                }

                // Reached when the data is not an IDeviceProxy or does not wrap a DataDevice.
                return base.IndexIcon;
            }
        }

        public override int IndexExpandedIcon
        {
            get
            {
                return this.IndexIcon;
            }
        }
    }
}
