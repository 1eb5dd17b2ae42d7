/*
 * Base for IEC 103 configuration rows, holding the index text and the function and information
 * numbers shared by analog and digital rows.
 */
namespace VelraBex.Services.Domain.Comparison.IecDataConfig
{
    public abstract class Iec103DataConfRowModel
    {
        public string Index { get; set; }

        public int FunctionNumber { get; set; }

        public int InformationNumber { get; set; }
    }
}
