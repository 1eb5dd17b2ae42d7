/*
 * Base document record used in listings: id, name, type, extension, link, version, tags, and an
 * optional size and dates. DocumentDetailsResult extends it.
 */
using System;
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class DocumentResult
    {
        public DateTime? CreationDate { get; set; }

        public string Extension { get; set; }

        public string Id { get; set; }

        public DateTime? LastModificationDate { get; set; }

        public string Name { get; set; }

        public long? Size { get; set; }

        public IEnumerable<string> Tags { get; set; }

        public string Type { get; set; }

        public string Url { get; set; }

        public string Version { get; set; }
    }
}
