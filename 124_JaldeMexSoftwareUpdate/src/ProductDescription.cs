using System;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// An installed product version whose updates are checked, as read from a configuration file.
    /// </summary>
    public class ProductDescription
    {
        public Guid Code { get; set; }

        public string Version { get; set; }

        public string DisplayName { get; set; }

        /// <summary>
        /// A description without code or version cannot be checked.
        /// </summary>
        public bool IsInvalid
        {
            get { return Code == Guid.Empty || string.IsNullOrEmpty(Version); }
        }

        /// <summary>
        /// True while the version is still a registry reference, i.e. the registry held no value
        /// for it.
        /// </summary>
        public bool VersionNotFoundInRegistry
        {
            get { return RegistryUtilities.IsRegistryReference(Version); }
        }
    }
}
