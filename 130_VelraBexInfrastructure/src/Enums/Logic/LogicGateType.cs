namespace VelraBex.Infrastructure.Enums.Logic
{
    /// <summary>
    /// Gate type of a logic function block, as stored in the device logic (its int value).
    /// Endpoint is the exclusive upper bound of the stored types; the callers' other spellings
    /// follow it as aliases.
    /// </summary>
    public enum LogicGateType
    {
        And,
        Or,
        Xor,
        Rs,
        Rsdl,
        Ct,
        AndOr,
        OrAnd,
        Invand,
        Invor,
        Ear,
        Ba,
        ST,
        J,
        JK,
        RST,
        JKR1,
        Counter,
        Endpoint,

        RS = Rs,
        CT = Ct,
        InvAnd = Invand,
        InvOr = Invor
    }
}
