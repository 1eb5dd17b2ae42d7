/*
 * Identifies a device by family, type, model, firmware version and application, lists firmware
 * versions, and checks compatibility with another device.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Interface
{
    public interface IDevice
    {
        string Family { get; }
        string Type { get; }
        string Model { get; }
        string FirmwareVersion { get; }
        string Application { get; }
        IEnumerable<string> FirmwareVersions { get; }

        bool IsCompatible(IDevice other);
    }
}
