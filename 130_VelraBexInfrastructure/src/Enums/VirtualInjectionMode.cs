namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// Sending mode of the sampled-value sender; the values are the sender's mode codes.
    /// </summary>
    public enum VirtualInjectionMode
    {
        Manual,
        FileFollowedByZero,
        FileCyclically,
        FileOnce
    }
}
