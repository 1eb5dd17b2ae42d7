/*
 * Reads the safeRepositorySettings section of the application configuration file. The static
 * Configuration property loads the section on first use and caches it in a static field, so later
 * calls reuse the same object. Each property reads its attribute by key from the section's value
 * store. Every key except the proxy URL is marked required, so the configuration system rejects a
 * section that lacks one.
 */
using System;
using System.Configuration;

namespace Framework.SR.Services.WebAPI.SafeRepositoryConfiguration
{
    public class SafeRepositoryConfiguration : ConfigurationSection
    {
        private const string ConfigSection = "safeRepositorySettings";

        private const string ProxyUrlKey = "ProxyUrl";
        private const string SafeRepositoryWebApiUrlKey = "SafeRepositoryWebAPIUrl";
        private const string SafeRepositoryIdmsURLKey = "SafeRepositoryIdmsURL";
        private const string SafeRepositoryLoginModeKey = "SafeRepositoryLoginMode";
        private const string SafeRepositoryRequestTimeoutKey = "SafeRepositoryRequestTimeout";

        private static SafeRepositoryConfiguration config;

        public static SafeRepositoryConfiguration Configuration
        {
            get
            {
                // If the section is missing from the file, GetSection returns null and the cache
                // stays null. The lookup is then repeated on the next call.
                if (config == null)
                {
                    config = (SafeRepositoryConfiguration) ConfigurationManager.GetSection(ConfigSection);
                }

                return config;
            }
        }

        [ConfigurationProperty(ProxyUrlKey, IsRequired = false)]
        public String ProxyUrl
        {
            get { return (string) this[ProxyUrlKey]; }
        }

        [ConfigurationProperty(SafeRepositoryWebApiUrlKey, IsRequired = true)]
        public String SafeRepositoryWebApiUrl
        {
            get { return (string) this[SafeRepositoryWebApiUrlKey]; }
        }

        [ConfigurationProperty(SafeRepositoryIdmsURLKey, IsRequired = true)]
        public String SafeRepositoryIdmsURL
        {
            get { return (string) this[SafeRepositoryIdmsURLKey]; }
        }

        [ConfigurationProperty(SafeRepositoryLoginModeKey, IsRequired = true)]
        public String SafeRepositoryLoginMode
        {
            get { return (string) this[SafeRepositoryLoginModeKey]; }
        }

        [ConfigurationProperty(SafeRepositoryRequestTimeoutKey, IsRequired = true)]
        public int SafeRepositoryRequestTimeout
        {
            // The configuration system converts the attribute to int, so a non-numeric value fails
            // when the section is loaded, not at this cast.
            get { return (int) this[SafeRepositoryRequestTimeoutKey]; }
        }
    }
}
