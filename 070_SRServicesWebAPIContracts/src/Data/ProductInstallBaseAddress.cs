namespace SR.Services.WebAPI.Contracts.Data
{
    /// <summary>
    /// Postal address of an installed product. Every field is a free-form string that may be empty
    /// or null.
    /// </summary>
    public class ProductInstallBaseAddress
    {
        /// <summary>
        ///     Gets or sets city.
        /// </summary>
        public string City { get; set; }

        /// <summary>
        ///     Gets or sets country.
        /// </summary>
        public string Country { get; set; }

        /// <summary>
        ///     Gets or sets county.
        /// </summary>
        public string County { get; set; }

        /// <summary>
        ///     Gets or sets phone.
        /// </summary>
        public string Phone { get; set; }

        /// <summary>
        ///     Gets or sets postCode.
        /// </summary>
        public string PostCode { get; set; }

        /// <summary>
        ///     Gets or sets state.
        /// </summary>
        public string State { get; set; }

        /// <summary>
        ///     Gets or sets street.
        /// </summary>
        public string Street { get; set; }
    }
}
