/*
 * Result shape for one bill-of-materials line. It nests through Items like BomItemParameter, but
 * it adds an Id and has no unit or cost.
 */
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class BomItemResult
    {
        public string Comments { get; set; }

        public string Description { get; set; }

        public string Id { get; set; }

        /// <summary>
        /// No constructor sets this, so it stays null unless it is assigned.
        /// </summary>
        public IEnumerable<BomItemResult> Items { get; set; }

        public string ProductRef { get; set; }

        public string ProductSerialNumber { get; set; }

        public int Quantity { get; set; }
    }
}
