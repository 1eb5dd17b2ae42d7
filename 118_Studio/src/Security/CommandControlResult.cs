namespace Studio.Security
{
    /// <summary>
    /// Result codes of the drivers' device commands (log off): zero is success, any other value is
    /// the driver's error code.
    /// </summary>
    public static class CommandControlResult
    {
        public const int Success = 0;
    }
}
