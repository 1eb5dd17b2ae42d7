/*
 * Extends the basic document result with its description, creator, modifier and version history.
 * It also carries flags for what the caller may do and which management features apply to the
 * document.
 */
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class DocumentDetailsResult : DocumentResult
    {
        public bool CanDeleteObject { get; set; }

        public bool CanUpdateCommunities { get; set; }

        public bool CanUpdateTags { get; set; }

        public bool CanUploadNewVersion { get; set; }

        public string Creator { get; set; }

        public string Description { get; set; }

        public IEnumerable<DocumentVersionResult> DocumentVersions { get; set; }

        public bool HasCommunityManagement { get; set; }

        public bool HasTagManagement { get; set; }

        public bool HasVersionManagement { get; set; }

        public string Modifier { get; set; }
    }
}
