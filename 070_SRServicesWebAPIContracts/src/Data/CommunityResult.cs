/*
 * Community result types. A base record holds the id, name, visibility and a shared flag; one
 * subclass adds the caller's role and another adds the member list. CommunitySharingParameter
 * names the documents and communities to link in one sharing request.
 */
using System;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class CommunityResult
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public string Visibility { get; set; }

        public bool IsSharedCommunity { get; set; }
    }

    public class CommunitySharingParameter
    {
        public System.Collections.Generic.IEnumerable<string> CommunitiesIds { get; set; }

        public System.Collections.Generic.IEnumerable<string> DocumentsIds { get; set; }
    }


    public class CommunityWithAssociatedRoleResult : CommunityResult
    {
        public String Role { get; set; }
    }

    public class CommunityWithUsersResult : CommunityResult
    {
        public System.Collections.Generic.IEnumerable<UserWithAssociatedRoleResult> Users { get; set; }
    }
}
