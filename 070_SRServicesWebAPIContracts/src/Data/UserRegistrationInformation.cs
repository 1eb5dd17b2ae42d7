/*
 * Records how far a user's registration has gone and which fields are still to be filled in.
 * UserRegistrationDetails maps each level to the fields it needs. Each field is given by its name,
 * current value, pattern and whether it is required.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class UserRegistrationInformation
    {
        public string Pattern { get; set; }

        public string PropertyName { get; set; }

        public string PropertyValue { get; set; }

        public bool Required { get; set; }
    }

    public class UserRegistrationDetails
    {
        public UserRegistrationDetails()
        {
            // Starts empty so callers can add entries without checking for null.
            Details = new Dictionary<UserRegistrationLevel, List<UserRegistrationInformation>>();
        }

        public Dictionary<UserRegistrationLevel, List<UserRegistrationInformation>> Details { get; set; }

        public UserRegistrationLevel Level { get; set; }
    }

    /// <summary>
    /// The values are distinct bits, so levels combine without overlap. For example, Level1 |
    /// Level2 gives 3, and HasFlag(Level3) tests bit 4.
    /// </summary>
    [Flags]
    public enum UserRegistrationLevel
    {
        /// <summary>
        /// User isn't even logged.
        /// </summary>
        [Description("Not identified")]
        None = 0,

        /// <summary>
        /// User is logged.
        /// </summary>
        [Description("User logged")]
        Level1 = 1,

        /// <summary>
        /// User informations (name, email...) are provided.
        /// </summary>
        [Description("User informations provided")]
        Level2 = 2,

        /// <summary>
        /// Asset information are provided.
        /// </summary>
        [Description("Asset informations provided")]
        Level3 = 4
    }
}
