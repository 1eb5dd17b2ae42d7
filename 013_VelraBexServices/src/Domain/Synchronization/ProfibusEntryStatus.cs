/*
 * States a Profibus entry can take during synchronization: empty, taken, reserved or undefined.
 */
namespace VelraBex.Services.Domain.Synchronization
{
    public enum ProfibusEntryStatus
    {
        Empty,
        Taken,
        Reserved,
        Undefined
    }
}
