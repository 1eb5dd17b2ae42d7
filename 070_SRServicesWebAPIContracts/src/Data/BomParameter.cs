/*
 * Input for creating or changing a bill of materials: a description plus its top-level items,
 * which start as an empty list.
 */
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class BomParameter
    {
        public BomParameter()
        {
            Items = new List<BomItemParameter>();
        }

        public string Description { get; set; }

        public IEnumerable<BomItemParameter> Items { get; set; }
    }
}
