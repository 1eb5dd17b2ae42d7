namespace Studio.Data.Facade.Workers.ExtPlatform
{
    /// <summary>
    /// Defines the type of conversion the system executes.
    /// </summary>
    public enum ConvertOperationType
    {
        /// <summary>
        /// Numeric values are explicit, so stored or passed values keep their meaning if members
        /// are reordered.
        /// </summary>
        HexToBin = 0,
        BinToHex = 1
    }
}
