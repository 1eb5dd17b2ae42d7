namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The protocol category of an IEC 103 folder, the last part of its type id (ProtocolTypeEnum.IEC103).
    /// </summary>
    public enum Iec103DataServiceCategory : byte
    {
        CS103 = 3
    }
}
