/*
 * Request wrapper holding one product; a validation attribute marks the product as required.
 */
using System.ComponentModel.DataAnnotations;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class ProductUpdateParameter
    {
        [Required]
        public Product Product { get; set; }
    }
}
