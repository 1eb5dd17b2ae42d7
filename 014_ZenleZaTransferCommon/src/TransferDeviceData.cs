/*
 * Holds a device's type and model and formats them as "Device Type: 'x', Model: 'y'" for display.
 */
namespace ZenleZa.Transfer.Common
{
    public class TransferDeviceData
    {
        public string Type { get; set; }

        public string Model { get; set; }

        public override string ToString()
        {
            return string.Format("Device Type: '{0}', Model: '{1}'", Type, Model);
        }
    }
}
