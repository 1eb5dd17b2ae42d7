namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The step of a connection setup or dial that failed; returned by Setup, Dial and HangUp of
    /// the connection proxies (0 is success).
    /// </summary>
    public enum ConnectionOpenError
    {
        ConnOpenModemNotConfigured = 1,
        ConnOpenSetModemNameFailed,
        ConnOpenSetCountryCodeFailed,
        ConnOpenSetAreaCodeFailed,
        ConnOpenSetPhoneNumberFailed,
        ConnOpenSetCountryAreaUseTAPIFailed,
        ConnOpenSetInitialTimeoutFailed,
        ConnOpenSetResolutionFailed,
        ConnOpenSetModemCommTypeFailed,
        ConnOpenDialModemNotConfigured,
        ConnOpenSetPortParameterFailed,
        ConnOpenDialFailed,
        ConnOpenSetStationAddressesFailed,
        ConnOpenSetResponseTimeFailed,
        ConnOpenSetIPPortFailed,
        ConnOpenSetIPAddressFailed,
        ConnOpenSetRelayAddressFailed,
        ConnOpenSetCommTypeFailed
    }
}
