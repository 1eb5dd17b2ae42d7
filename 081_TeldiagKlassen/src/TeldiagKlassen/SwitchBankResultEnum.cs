namespace TeldiagKlassen
{
    /// <summary>
    /// Outcome of the bank switch (P30MCLKlass.DoSwitchbankOperation).
    /// </summary>
    public enum SwitchBankResultEnum
    {
        Done,
        ReadBackFailed,
        LoginRequired,
        LoginOptional,
        LoginFailedNotAllowed,
        WrongParameterization
    }
}
