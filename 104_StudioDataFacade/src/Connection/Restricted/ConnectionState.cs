namespace Studio.Data.Facade.Connection.Restricted
{
    /// <summary>
    /// Defines the states of a connection with regard to the connections already in use.
    /// </summary>
    internal enum ConnectionState : uint
    {
        /// <summary>
        /// Unknown is 0, so it is the default value of a ConnectionState field that was never
        /// assigned.
        /// </summary>
        Unknown = 0,
        NoRestricted = 1,
        SerialConnIsInUse = 2,
        EthConnIsInUse = 3,
        ModemConnIsInUse = 4,
        EthAndModemConnAreInUse = 5,
        EthAndSerialConnAreInUse = 6,
        SerialAndModemConnAreInUse = 7,
        Equal = 8,
        /// <summary>
        /// ItemsCount equals the number of members before it, so new states must be inserted above
        /// it and it must be renumbered.
        /// </summary>
        ItemsCount = 9,
    }
}
