namespace TeldiagKlassen
{
    /// <summary>
    /// The configuration bank an MCL upload or file-info request addresses.
    /// </summary>
    public enum TenBankType
    {
        sdMCLSetBankActive,
        sdMCLSetAlternative
    }
}
