using Microsoft.Win32;

namespace Studio.Registry
{
	/// <summary>
	/// List of S1 Studio related settings. 
	/// </summary>
	public sealed class Settings
    {
		/// <summary>
		/// The static instance.
		/// </summary>
        public static Settings Instance => mInstance;

        /// <summary>
        /// Gets or sets the language.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        public string Language
        {
            get
            {
                // An empty default means both a missing value and an empty stored string fall
                // through to the machine-wide value.
                string language = AppRegistry.GetValue<string>("Language", string.Empty, true);

                if (string.IsNullOrEmpty(language))
                {
                    // If neither hive holds a language, the result is "en-GB".
                    language = AppRegistry.GetValue<string>("Language", "en-GB", false);
                }

                return language;
            }
            set
            {
                // Only the per-user value is written, so it overrides the machine value on later
                // reads.
                AppRegistry.SetValue<string>("Language", value, RegistryValueKind.String);
            }
        }

        /// <summary>
        /// Creates a new settings object.
        /// </summary>
        public Settings() { }

        /// <summary>
        /// The shared static instance.
        /// </summary>
        private static readonly Settings mInstance = new Settings();
    }
}
