/*
 * Digital row of an IEC 103 data configuration, adding general interrogation, event and control
 * flags and an item text to the shared row fields.
 */
namespace VelraBex.Services.Domain.Comparison.IecDataConfig
{
    public class Iec103DataConfDigitalRowModel : Iec103DataConfRowModel
    {
        public bool GeneralInterrogationFlag { get; set; }

        public bool EventFlag { get; set; }

        public bool ControlFlag { get; set; }

        public string Item { get; set; }
    }
}
