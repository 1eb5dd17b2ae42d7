/*
 * Bill of materials as the service returns it, with its own id, version and dates, the product it
 * belongs to, and a tree of item results.
 */
using System;
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class BomResult
    {
        /// <summary>
        /// Both dates are nullable, so either one can be absent.
        /// </summary>
        public DateTime? CreationDate { get; set; }

        public string Description { get; set; }

        public string Id { get; set; }

        public IEnumerable<BomItemResult> Items { get; set; }

        public DateTime? LastModificationDate { get; set; }

        public string ProductRef { get; set; }

        public string ProductSerialNumber { get; set; }

        public string Version { get; set; }
    }
}
