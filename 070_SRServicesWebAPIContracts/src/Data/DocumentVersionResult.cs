/*
 * One entry in a document's version history, with the creator's names and username. Unlike
 * DocumentResult, CreationDate here is a plain DateTime, not nullable.
 */
using System;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class DocumentVersionResult
    {
        public DateTime CreationDate { get; set; }

        public string CreatorFirstName { get; set; }

        public string CreatorLastName { get; set; }

        public string Description { get; set; }

        public string Id { get; set; }

        public string Label { get; set; }

        public string Name { get; set; }

        public string Username { get; set; }
    }
}
