/*
 * Analog row of an IEC 103 data configuration, adding the ASDU and the data item names to the
 * shared row fields.
 */
namespace VelraBex.Services.Domain.Comparison.IecDataConfig
{
    public class Iec103DataConfAnalogRowModel : Iec103DataConfRowModel
    {
        public string Asdu { get; set; }

        public string DataItemNames { get; set; }
    }
}
