namespace ZenleZa.TransferCourier
{
    /// <summary>
    /// The result the Courier driver's file and command calls give when they succeed.
    /// </summary>
    public static class ErrorCode
    {
        public const int NoError = 0;
    }
}
