/*
 * Login credentials. Both fields are required, and the password carries the password data type
 * annotation.
 */
using System.ComponentModel.DataAnnotations;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class UserLoginParameter
    {
        [Required]
        public string Login { get; set; }

        [DataType(DataType.Password)]
        [Required]
        public string Password { get; set; }
    }
}
