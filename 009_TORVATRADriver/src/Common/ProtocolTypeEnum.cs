namespace TORVATRA.Driver.Common
{
    public enum ProtocolTypeEnum
    {
        /// <summary>
        /// Init comes before Unknown, so Unknown is 0; NumberOfTypes is only a count.
        /// </summary>
        Init = -1,
        /// <summary>
        /// Unknown type
        /// </summary>
        Unknown,
        /// <summary>
        /// Courier protocol 
        /// </summary>
        Courier,
        Modbus,
        IEC103,
        IEC61850,
        IEC103ExtPlatform,
        NumberOfTypes
    }
}
