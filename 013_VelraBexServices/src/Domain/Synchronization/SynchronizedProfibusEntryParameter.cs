/*
 * Profibus entry to copy, holding its offset as text, its slot length and its value.
 */
namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedProfibusEntryParameter
    {
        public string Offset { get; set; }
        public int Length { get; set; }
        public string Value { get; set; }

        public int GetParsedOffset()
        {
            if (int.TryParse(this.Offset, out var offset))
            {
                return offset;
            }
            // -1 marks an unparsable offset, which ProfibusCopyRuleChecker.CanCopy refuses.
            return -1;
        }
    }
}
