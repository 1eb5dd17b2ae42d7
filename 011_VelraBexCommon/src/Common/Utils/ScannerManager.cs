/*
 * Lists the system's WIA scanners and classifies them. It walks the DeviceManager's device infos
 * and connects to each scanner-type device. Devices whose device-type property is at least 21 are
 * kept and yielded as a ScannerDevice with a trimmed name, a model type and a protocol version.
 * Because the method is an iterator, devices are connected only while the caller enumerates.
 */
using System.Collections.Generic;
using System.Linq;
using VelraBex.Common.DataTypes;
using WIA;
using WIA_DPC = WIA.WIA_DEVICE_PROPERTY_ID;
using WIA_DIP = WIA.WIA_DEVICE_INFO_PROPERTY_ID;

namespace VelraBex.Common.Common.Utils
{
    public class ScannerManager
    {
        private readonly DeviceManager deviceManager;

        public ScannerManager()
        {
            deviceManager = new DeviceManagerClass();
        }

        public IEnumerable<ScannerDevice> GetSystemScanners()
        {
            // WIA collections are indexed from 1, so the loop runs from 1 through Count inclusive.
            for (var i = 1; i <= deviceManager.DeviceInfos.Count; i++)
            {
                var deviceInfo = deviceManager.DeviceInfos[i];
                ScannerDevice P5P1Device = null;
                if (deviceInfo.Type == WiaDeviceType.ScannerDeviceType)
                {
                    // Connect opens the device so its properties can be read.
                    var device = deviceInfo.Connect();
                    var type = (uint)device.Properties[WIA_DIP.WIA_DIP_DEV_TYPE].get_Value();
                    // Devices whose type value is below 21 are skipped and never yielded.
                    if (type >= 21)
                    {
                        P5P1Device = new ScannerDevice(deviceInfo)
                        {
                            Name = device.Properties[WIA_DIP.WIA_DIP_DEV_NAME].get_Value().ToString().Trim()
                        };
                        var name = device.Properties[WIA_DIP.WIA_DIP_DEV_DESC].get_Value().ToString();
                        var version = device.Properties[WIA_DIP.WIA_DIP_DRIVER_VERSION].get_Value().ToString();

                        // The description decides the model. The P1 model name is matched
                        // case-sensitively, the two P1 Max names ignore case, and the P2 match is
                        // case-sensitive. Both P1 and P2 take the driver version as protocol
                        // version.
                        if (!string.IsNullOrWhiteSpace(name) && (name.Contains(Constants.P1Model) || name.ToLower().Contains(Constants.P1MaxModel1.ToLower()) || name.ToLower().Contains(Constants.P1MaxModel2.ToLower())))
                        {
                            P5P1Device.Type = Constants.P1Comm;
                            P5P1Device.ProtocolVersion = version;
                        }
                        else if (!string.IsNullOrWhiteSpace(name) && name.Contains(Constants.P2Model))
                        {
                            P5P1Device.Type = Constants.P2Comm;
                            P5P1Device.ProtocolVersion = version;
                        }
                        else
                        {
                            P5P1Device.Type = Constants.P5Comm;
                            // Anything else counts as P5. Its version is the last hyphen-separated
                            // part of the description's first space-separated word, so "ABC-123
                            // Scanner" gives "123". An empty description gives null.
                            P5P1Device.ProtocolVersion = name?.Split(new[] {" "}, System.StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()?.Split(new[] {"-"}, System.StringSplitOptions.RemoveEmptyEntries).LastOrDefault();
                        }

                        yield return P5P1Device;
                    }
                }
            }
        }
    }
}
