/*
 * User account data returned by the service, with two extensions: one adds the user's role in a
 * community, the other adds the user's communities with the role in each.
 */
namespace SR.Services.WebAPI.Contracts.Data
{
    public class UserResult
    {
        public string CountryCode { get; set; }

        public string Email { get; set; }

        public string FirstName { get; set; }

        public string LanguageCode { get; set; }

        public string LastName { get; set; }

        public string PhoneNumber { get; set; }

        public string Username { get; set; }

        /// <summary>
        /// The region, country, language and notification fields match those of
        /// UserPreferenceResult.
        /// </summary>
        public int RegionId { get; set; }

        public bool EmailNotification { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the user is internal to the company.
        /// </summary>
        public bool IsInternal { get; set; }
    }


    public class UserWithAssociatedRoleResult : UserResult
    {
        public string Role { get; set; }
    }

    public class UserWithCommunitiesResult : UserResult
    {
        public System.Collections.Generic.IEnumerable<CommunityWithAssociatedRoleResult> Communities { get; set; }
    }
}
