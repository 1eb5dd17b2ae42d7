/*
 * Binds a list of device images from XML, each pairing a device, a model and an image path.
 * GetDeviceImage returns the path of the first entry whose model ElementValidator accepts for the
 * given device name.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    public class DeviceImage
    {
        #region Properties

        [XmlAttribute("device")]
        public string Device;
        [XmlAttribute("model")]
        public string Model;
        [XmlAttribute("image")]
        public string ImagePath;

        #endregion
    }

    public class DeviceImagesCollection
    {
        #region Properties

        [XmlElement("Image")]
        public List<DeviceImage> Images = new List<DeviceImage>();

        #endregion

        #region Methods

        public string GetDeviceImage(string deviceName)
        {
            // Returns null when no entry matches or when the matching entry has no path. A null
            // entry reaches the validator with a null model.
            return Images.FirstOrDefault(i => ElementValidator.IsValid(i?.Model, deviceName))?.ImagePath;
        }

        #endregion
    }
}
