/*
 * One value to write at a given index of an array or table parameter.
 */
namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedParameterValue
    {
        public int Index { get; set; }
        public string Value { get; set; }
    }
}
