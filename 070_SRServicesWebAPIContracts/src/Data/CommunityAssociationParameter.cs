/*
 * Pairs a user login with the role to grant that user in a community.
 */
namespace SR.Services.WebAPI.Contracts.Data
{
    public class CommunityAssociationParameter
    {
        public string Login { get; set; }

        public string Role { get; set; }
    }
}
