/*
 * Reads display fields for one DataDevice. Name, type and presented model come straight from the
 * device; software version and serial are replaced by the localized InformationNotAvailable text
 * when null or empty; the path is built from ancestor names. Subclasses override the virtual
 * getters to derive type, model, software reference or F number differently.
 */
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class DeviceInfo
    {
        protected DataDevice dataDevice;

        public DeviceInfo(DataDevice dataDeviceIn)
        {
            dataDevice = dataDeviceIn;
        }

        public string GetDeviceName()
        {
            return dataDevice.Name;
        }

        public string GetDevicePath()
        {
            return BuildDevicePath(dataDevice);
        }

        public virtual string GetDeviceType()
        {
            return dataDevice.Type;
        }

        public virtual string GetModelNumber()
        {
            return dataDevice.PresentedModel;
        }

        public virtual string GetSoftwareReference()
        {
            string result = string.Empty;

            // Null and empty are treated alike and both produce the localized text.
            if (string.IsNullOrEmpty(dataDevice.DeviceMinorSoftwareVersion))
            {
                result = LanguageResources.GetString("InformationNotAvailable");
            }
            else
            {
                result = dataDevice.DeviceMinorSoftwareVersion;
            }
            return result;
        }

        public virtual string GetFNumber()
        {
            string result = string.Empty;

            if (string.IsNullOrEmpty(dataDevice.Serial))
            {
                result = LanguageResources.GetString("InformationNotAvailable");
            }
            else
            {
                result = dataDevice.Serial;
            }
            return result;
        }

        /// <summary>
        /// Recurses up the Parent chain: the topmost element adds nothing, and each element below
        /// it appends its Name after a backslash. Example: root R, station S, device D gives S\D; a
        /// device with no parent gives an empty string.
        /// </summary>
        private string BuildDevicePath(IElement dataDeviceIn)
        {
            string result = "";
            const string sep = "\\";

            if ((dataDeviceIn.Parent != null))
            {
                var parentPath = BuildDevicePath(dataDeviceIn.Parent);
                result = (parentPath.Length > 0 ? parentPath + sep : parentPath) + dataDeviceIn.Name;
            }
            return result;
        }
    }
}
