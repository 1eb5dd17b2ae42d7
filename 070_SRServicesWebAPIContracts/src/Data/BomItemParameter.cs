/*
 * Describes one bill-of-materials line sent to the service. Each item can hold child items of the
 * same type, so the items form a tree of any depth.
 */
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class BomItemParameter
    {
        public BomItemParameter()
        {
            // Items starts as an empty list, so a new item reads as a leaf instead of null.
            Items = new List<BomItemParameter>();
        }

        public string Comments { get; set; }

        public string Description { get; set; }

        public IEnumerable<BomItemParameter> Items { get; set; }

        public string ProductRef { get; set; }

        public string ProductSerialNumber { get; set; }

        public int Quantity { get; set; }

        public string Unit { get; set; }

        public decimal UnitCost { get; set; }
    }
}
