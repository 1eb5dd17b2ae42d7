/*
 * Comparison parameter model for an IEC 103 data configuration, with separate headers for the
 * analog and digital sections and the list of compared items.
 */
using System.Collections.Generic;
using VelraBex.Services.Domain.Comparison;

namespace VelraBex.Services.Domain.Comparison.IecDataConfig
{
    public class Iec103DataConfigModel : IParameterModel
    {
        public string AnalogHeader { get; set; }

        public string DigitalHeader { get; set; }

        public IList<Iec103DataConfItem> Items { get; set; }

        public Iec103DataConfigModel()
        {
            // The list starts empty, so callers can add items without checking for null first.
            Items = new List<Iec103DataConfItem>();
        }

        public string Name { get; set; }
    }
}
