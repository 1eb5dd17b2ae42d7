/*
 * Holds four strings (break code, serial number, device type and VID number) set once in the
 * constructor; HasAllParameters is false as soon as any of the four is null or empty.
 */
namespace DataModel.Connection
{
    public class P3DeviceBreakParameters
    {
        public string DeviceType { get; }
        public string BreakCode { get; }
        public string SerialNumber { get; }

        public string VidNumber { get; }

        /// <summary>
        /// The arguments come in the order breakCode, serialNumber, deviceType, vidNumber, which
        /// differs from the property order, so positional callers must keep this sequence.
        /// </summary>
        public P3DeviceBreakParameters(string breakCode, string serialNumber, string deviceType, string vidNumber)
        {
            DeviceType = deviceType;
            BreakCode = breakCode;
            SerialNumber = serialNumber;
            VidNumber = vidNumber;
        }

        //used for validation
        public bool HasAllParameters =>
           !string.IsNullOrEmpty(BreakCode) && !string.IsNullOrEmpty(SerialNumber) && !string.IsNullOrEmpty(DeviceType)
           && !string.IsNullOrEmpty(VidNumber);


    }
}
